/*
 * Names and manages the temp folder and files shared by the C_COMW worker and the report builder.
 * Files are named XZ_NNN.csv or PGM_NNN.csv in root\Temp\XZ. CreateDir deletes that folder with
 * its contents and creates it empty, and DelDir removes it while ignoring errors. GetReportID
 * reads the three-digit ID back out of such a name.
 */
using System;
using System.IO;

namespace TALSALIN.Sale.CreateReport
{
    /// <summary>
    /// 帳票の一時作業ファイルを読み込む
    /// </summary>
    public class TempClass
    {
        /// <summary>
        /// 相対
        /// 一時作業ディレクトリ
        /// </summary>
        private const string TEMP_DIR = @"Temp\XZ";



        /// <summary>
        /// 一時ファイル名作成(ディレクトリ以外)
        /// </summary>
        /// <param name="argXZFlg">true:XZデータ、false:プログラム情報</param>
        /// <param name="argReportId">帳票ID</param>
        /// <returns>一時ファイル名</returns>
        public string CreateFileName(bool argXZFlg, int argReportId)
        {
            string wStrFilePath = null;

            // 初期化
            if (argXZFlg)
            {
                // IDs are padded to at least three digits: ID 14 gives "XZ_014.csv" and program ID
                // 7 gives "PGM_007.csv".
                wStrFilePath = string.Format("XZ_{0:000}.csv", argReportId);
            }
            else
            {
                wStrFilePath = string.Format("PGM_{0:000}.csv", argReportId);
            }

            return wStrFilePath;
        }

        /// <summary>
        /// 一時作業ディレクトリ名作成
        /// </summary>
        /// <param name="argStrRoot">CV10用ルートディレクトリ</param>
        /// <returns>一時作業ディレクトリ名</returns>
        public string CreateDirName(string argStrRoot)
        {
            string wStrTempDir = null;
            // The folder path is rebuilt the same way on every call. CreateDir and DelDir
            // therefore reach the same folder when given the same root.
            wStrTempDir = string.Format("{0}\\{1}", argStrRoot, TEMP_DIR);
            return wStrTempDir;
        }

        /// <summary>
        /// 一時作業ディレクトリ作成
        /// </summary>
        /// <param name="argStrRoot">CV10用ルートディレクトリ</param>
        /// <returns>一時作業ディレクトリ名</returns>
        public string CreateDir(string argStrRoot)
        {
            // 一時作業ディレクトリ名
            string wStrTempDir = CreateDirName(argStrRoot);

            // 作業ディレクトリがすでに存在する場合 
            if (Directory.Exists(wStrTempDir))
            {
                // ディレクトリ削除
                Directory.Delete(wStrTempDir, true);
            }

            // 作業ディレクトリを作成
            Directory.CreateDirectory(wStrTempDir);

            // 一時作業ディレクトリ名
            return wStrTempDir;
        }

        /// <summary>
        /// 一時作業ディレクトリ削除
        /// </summary>
        /// <param name="argStrRoot">CV10用ルートディレクトリ</param>
        public void DelDir(string argStrRoot)
        {
            // Errors are swallowed so that the cleanup in CreateReport's finally block can't
            // replace an exception already being thrown.
            try
            {
                // 作業ディレクトリがすでに存在する場合 
                if (Directory.Exists(CreateDirName(argStrRoot)))
                {
                    // ディレクトリ削除
                    Directory.Delete(CreateDirName(argStrRoot), true);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// 一時作業ファイル名からReportIdを取得する
        /// </summary>
        /// <param name="argStrName">ファイル名</param>
        /// <returns>ReportId</returns>
        public int GetReportID(string argStrName)
        {
            // 帳票ID
            int wReportId = -1;

            try
            {
                // For "XZ_014.csv" the split on '_' gives "XZ" and "014.csv". The first three
                // characters of the last piece, "014", parse to 14.
                FileInfo wFileinfo = new System.IO.FileInfo(argStrName);

                // ファイル名
                string wStrFilename = wFileinfo.Name;

                // レポートIDの文字列
                string[] wStrArray = wStrFilename.Split('_');

                // レポートIDを取得
                wReportId = Convert.ToInt32(wStrArray[wStrArray.Length - 1].Substring(0, 3));
            }
            catch
            {
                // A name with no usable three characters or no digits there returns -1.
                wReportId = -1;
                return wReportId;
            }

            return wReportId;
        }
    }
}
