/*
 * Builds and parses names for archived XZ data. Folders nest as root\XZ\<DAILY|PT1|PT2>\yyyy\MM,
 * and CreateSaveDir creates that chain on demand. Archive file names combine the X/Z letter, a
 * three-digit number from DailyPTClass.GetId plus the report ID, the day, and an optional A–Z
 * suffix that avoids overwriting. The search patterns match this layout. AnalyzeDataName splits
 * such a name back into its fields and marks a failure by setting StrXZ to null.
 */
using System;
using System.Text;
using System.IO;
using TALSALIN.Sale.IniFile;

namespace TALSALIN.Sale.CreateReport
{
    /// <summary>
    /// データファイル取得用クラス
    /// </summary>
    public class XZDataClass
    {
        /// <summary>
        /// 一日の取引データ
        /// </summary>
        private const string PATH_DAILY    = "DAILY";
        /// <summary>
        /// PT1回目印字データ
        /// </summary>
        private const string PATH_PT1       = "PT1";
        /// <summary>
        /// PT2回目印字データ
        /// </summary>
        private const string PATH_PT2       = "PT2";

        /// <summary>
        /// XZファイル名の最小桁
        ///  XZPNN_DD
        /// </summary>
        private const int MIN_XZDATAFILE_LEN = 7;

        /// <summary>
        /// XZファイル名の最大桁(連番付き)
        ///  XZPNN_DDA
        /// </summary>
        private const int MAX_XZDATAFILE_LEN = 8;

        /// <summary>
        /// ディレクトリ名作成
        /// </summary>
        /// <param name="argStrRoot">CV10ルートフォルダ</param>
        /// <returns>XZディレクトリ名</returns>
        public string CreateDirName(string argStrRoot)
        {
            string wRet;

            // All the longer CreateDirName overloads build on this root\XZ path.
            wRet = string.Format("{0}\\XZ", argStrRoot);
            return wRet;
        }

        /// <summary>
        /// ディレクトリ名作成
        /// </summary>
        /// <param name="argStrRoot">CV10ルートフォルダ</param>
        /// <param name="argStrDailyPT">DAILY/PT区分</param>
        /// <returns>XZディレクトリ名</returns>
        public string CreateDirName(string argStrRoot, string argStrDailyPT)
        {
            // DAILY/PT区分識別子から名称に変換
            string wDailyPt = null;
            // Only the three known names pass through. Any other value leaves the name null, which
            // string.Format writes as empty, so the path ends in "XZ\".
            switch (argStrDailyPT)
            {
                case PATH_DAILY:
                    wDailyPt = PATH_DAILY;
                    break;
                case PATH_PT1:
                    wDailyPt = PATH_PT1;
                    break;
                case PATH_PT2:
                    wDailyPt = PATH_PT2;
                    break;
            }

            return string.Format("{0}\\{1}", this.CreateDirName(argStrRoot), wDailyPt);
        }

        /// <summary>
        /// ディレクトリ名作成
        /// </summary>
        /// <param name="argStrRoot">CV10ルートフォルダ</param>
        /// <param name="argStrDailyPT">DAILY/PT区分</param>
        /// <param name="argYear">年</param>
        /// <returns>XZディレクトリ名</returns>
        public string CreateDirName(string argStrRoot, string argStrDailyPT, int argYear)
        {
            // The year is padded to at least four digits.
            return string.Format("{0}\\{1:0000}", this.CreateDirName(argStrRoot, argStrDailyPT), argYear);
        }

        /// <summary>
        /// ディレクトリ名作成
        /// </summary>
        /// <param name="argStrRoot">CV10ルートフォルダ</param>
        /// <param name="argStrDailyPT">DAILY/PT区分</param>
        /// <param name="argYear">年</param>
        /// <param name="argMonth">月</param>
        /// <returns>XZディレクトリ名</returns>
        public string CreateDirName(string argStrRoot, string argStrDailyPT, int argYear, int argMonth)
        {
            // The month is padded to two digits; month 3 gives "03".
            return string.Format("{0}\\{1:00}", this.CreateDirName(argStrRoot, argStrDailyPT, argYear), argMonth);
        }

        /// <summary>
        /// 保管先フォルダ作成
        /// 所定のフォルダがなければ作成する
        /// </summary>
        /// <param name="argStrRoot">CV10ルートフォルダ</param>
        /// <param name="argStrDailyPT">DAILY/PT区分</param>
        /// <param name="argYear">年</param>
        /// <param name="argMonth">月</param>
        /// <returns>作成したフォルダ名</returns>
        public string CreateSaveDir(string argStrRoot, string argStrDailyPT, int argYear, int argMonth)
        {
            string wStrSaveFolder = this.CreateDirName(argStrRoot, argStrDailyPT, argYear, argMonth);

            // CreateDirectory builds every missing folder in the chain, so the year and month
            // folders need no separate step.
            if (Directory.Exists(wStrSaveFolder) == false)
            {
                Directory.CreateDirectory(wStrSaveFolder);
            }
            return wStrSaveFolder;
        }

        /// <summary>
        /// 保管ファイル名
        /// </summary>
        /// <param name="argStrXZ">X/Z区分</param>
        /// <param name="argStrDailyPT">DAILY/PT1/PT2</param>
        /// <param name="ReportId">帳票Id</param>
        /// <param name="argDay">日付</param>
        /// <param name="argStrSavePath">保管先のフォルダ名</param>
        /// <returns></returns>
        public string CreateSaveFileName(string argStrXZ, string argStrDailyPT, int ReportId, int argDay, string argStrSavePath)
        {
            string wCsvFile = null;
            // For a sum of 11 and day 5 the name is "Z011_05.csv". This is the same layout
            // AnalyzeDataName expects, with the hundreds digit of the sum taken as the DAILY/PT
            // digit.
            wCsvFile = string.Format("{0}{1:000}_{2:00}.csv", argStrXZ, new DailyPTClass().GetId(argStrDailyPT) + ReportId, argDay);

            if (File.Exists(string.Format("{0}\\{1}", argStrSavePath, wCsvFile)))
            {
                // The suffix runs from byte 0x41 to 0x5A, which is 'A' to 'Z'. The first free name
                // is used, e.g. "Z011_05A.csv".
                for (int loopCounter = 0; loopCounter < 26; loopCounter++)
                {
                    wCsvFile = string.Format("{0}{1:000}_{2:00}{3}.csv", argStrXZ, new DailyPTClass().GetId(argStrDailyPT) + ReportId, argDay, Encoding.ASCII.GetString(new byte[] { Convert.ToByte(0x41 + loopCounter) }));
                    if (File.Exists(string.Format("{0}\\{1}", argStrSavePath, wCsvFile)) == false)
                    {
                        break;
                    }
                }
            }

            // If all 26 suffixed names also exist, the loop ends on the 'Z' name. The caller's
            // File.Copy with overwrite then replaces that file.
            return wCsvFile;
        }

        /// <summary>
        /// XZデータ走査パターン作成
        /// </summary>
        /// <param name="argStrXZ">X/Z区分</param>
        /// <param name="argStrDailyPT">DAILY/PT1/PT2</param>
        /// <returns>走査パターン</returns>
        public string CreateSearchPattern(string argStrXZ, string argStrDailyPT)
        {
            string wRet = null;
            // The integer quotient of GetId by 100 fills one digit, and ?? stands for the two
            // report-ID digits. For "X" and a quotient of 1 the pattern is "X1??_*.csv".
            wRet = string.Format("{0}{1:0}??_*.csv", argStrXZ, new DailyPTClass().GetId(argStrDailyPT) / 100);

            return wRet;
        }

        /// <summary>
        /// XZデータ走査パターン作成
        /// </summary>
        /// <param name="argStrXZ">X/Z区分</param>
        /// <param name="argStrDailyPT">DAILY/PT1/PT2</param>
        /// <param name="argDay">日付</param>
        /// <returns></returns>
        public string CreateSearchPattern(string argStrXZ, string argStrDailyPT, int argDay)
        {
            string wRet = null;
            // This adds the day, padded to two digits, after the underscore. The trailing * also
            // matches names with a suffix letter.
            wRet = string.Format("{0}{1:0}??_{2:00}*.csv", argStrXZ, new DailyPTClass().GetId(argStrDailyPT) / 100, argDay);

            return wRet;
        }


        /// <summary>
        /// 読み込んだファイル名を解析し、XZファイル明細テーブルの各項目を取得する
        ///「XZ区分」＜1文字＞「DAILY/PT区分」＜1文字＞「帳票部門ID」＜2文字＞「_」「日付」＜2文字＞「連番」＜(有る場合)1文字＞
        /// </summary>
        /// <param name="argStrFileName">対象データ</param>
        /// <returns>データファイル明細テーブル</returns>
        public XZFILE_ITEM_TABLE AnalyzeDataName(string argStrFileName)
        {
            // データファイル明細テーブル
            XZFILE_ITEM_TABLE wData = new XZFILE_ITEM_TABLE();

            // Each failed check throws, and the catch below turns that into the StrXZ = null
            // result.
            try
            {
                // ファイル名の切り出し
                argStrFileName = new FileInfo(argStrFileName).Name;

                // ファイル名の桁数を取得
                int wStrLen = new FileInfo(argStrFileName).Name.Length - new FileInfo(argStrFileName).Extension.Length;

                // ファイル名の桁数が最小桁数(XZPNN_DD)でも、最大桁数(XZPNN_DDA)でもない
                if ((wStrLen != MIN_XZDATAFILE_LEN) && (wStrLen != MAX_XZDATAFILE_LEN))
                {
                    throw new Exception();
                }

                //********** XZ区分 **********  
                // 1,1"XZ区分<1文字>"Ｘ:X日報<実績>｜｜Ｚ:Ｚ日報<締め>
                wData.StrXZ = argStrFileName.Substring(0, 1).ToUpper();
                // Lower-case letters are accepted, because the first character is upper-cased
                // before the check.
                if (wData.StrXZ != "X" && wData.StrXZ != "Z")
                {
                    throw new Exception();
                }

                // ********** DAILY/PT **********  
                // 2,1"DAILY/PT<1文字>"  
                // 0:ＤＡＩＬＹ区分<一日の取引データ>
                // 1:ＰＴ区分Ｐ<ﾚｼｰﾄ印字Ｐｒｉｎｔ>第１回目
                // 2:ＰＴ区分２<ﾚｼｰﾄ印字Ｐｒｉｎｔ>第２回目
                string wStrData = argStrFileName.Substring(1, 1);
                // The single digit is multiplied by 100 before the DailyPTClass lookup. A
                // non-digit makes Convert.ToInt32 throw.
                wData.StrDailyPT = new DailyPTClass().GetString(Convert.ToInt32(wStrData)*100);

                // 該当するDAILYPTが見つからない
                if (wData.StrDailyPT == null || wData.StrDailyPT.Length == 0)
                {
                    throw new Exception();
                }

                // **********帳票ID**********
                // 3,2"Report<帳票部門ID>"
                wStrData = argStrFileName.Substring(2, 2);
                wData.ReportId = Convert.ToInt32(wStrData);

                // These seven IDs are the same set that CreateReportClass.ViewReport can draw.
                if ((wData.ReportId != 11)
                 && (wData.ReportId != 12)
                 && (wData.ReportId != 14)
                 && (wData.ReportId != 15)
                 && (wData.ReportId != 17)
                 && (wData.ReportId != 19)
                 && (wData.ReportId != 20))
                {
                    throw new Exception();
                }

                //********** 日付 **********  
                // 6,2 "日付"(01～31)
                wStrData = argStrFileName.Substring(5, 2);
                // The day is the two characters after the underscore, e.g. "05" gives 5, and it
                // must be between 1 and 31.
                wData.Day = Convert.ToInt32(wStrData);

                if (wData.Day < 1 || wData.Day > 31)
                {
                    throw new Exception();
                }

                // 最小桁数(XZPNN_DD)の場合、連番はあり得ない
                if (wStrLen == MIN_XZDATAFILE_LEN)
                {
                    // 連番は空文字とする
                    wData.StrSeqNum = "";
                }
                else
                {
                    //********** 連番 **********  
                    // 8,1 "連番"
                    //ＡＳＣＩＩｺｰﾄﾞ65～90
                    wData.StrSeqNum = argStrFileName.Substring(7, 1).ToUpper();
                    // The suffix must be an upper-case ASCII letter after upper-casing, i.e. 'A'
                    // to 'Z'.
                    if (Convert.ToChar(wData.StrSeqNum) < 0x41 || Convert.ToChar(wData.StrSeqNum) > 0x5A)
                    {
                        throw new Exception();
                    }
                }
            }
            catch
            {
                // StrXZ is set to null as the failure marker. Fields parsed before the failing
                // check keep their values, so callers should test StrXZ first.
                wData.StrXZ = null;
            }
            return wData;
        }

        /// <summary>
        /// データファイルの構造
        /// </summary>
        public struct XZFILE_ITEM_TABLE
        {
            /// <summary>X/Z区分</summary>
            public string StrXZ;
            /// <summary>DAILY PT1 PT2</summary>
            public string StrDailyPT;
            /// <summary>帳票ID</summary>
            public int ReportId;
            /// <summary>Day</summary>
            public int Day;
            /// <summary>連番</summary>
            public string StrSeqNum;
        }
    }
}
