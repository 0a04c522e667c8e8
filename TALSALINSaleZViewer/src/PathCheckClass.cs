/*
 * Decides whether at least one XZ data file exists under PathClass.RootDir for a daily part name,
 * optionally narrowed to a year, month or day. The FileSearch overloads chain downward: the
 * part-only form walks year folders and calls the year form, which walks month folders and calls
 * the month form, which scans that month folder's files. The day form scans the same month folder
 * but also requires the parsed day to match. Folder paths come from XZDataClass.CreateDirName, and
 * file names are parsed by XZDataClass.AnalyzeDataName. CheckDate validates every year, month and
 * day string first, so Convert.ToInt32 never sees text it cannot parse.
 */
using System;
using System.IO;
using System.Windows.Forms;
using TALSALIN.Sale.CreateReport;

namespace TALSALIN.Sale.ZViewer
{
    public class PathCheckClass
    {
        //=====================================================================================
        // メソッド名　：FileSearch()
        // 機能概要　　：指定されたディレクトリ内にファイルが存在するかどうか確認する
        // パラメータ　：argStrDailyPT = ディレクトリ名（日計部名）
        // 関数値　　　：true=ファイルが存在（できた）ときに返される
        //=====================================================================================
        public bool FileSearch(string argStrDailyPT)
        {
            // result stays false on every early return, so a missing folder and an empty folder
            // both give the same answer.
            bool result = false;

            string diName = new XZDataClass().CreateDirName(PathClass.RootDir, argStrDailyPT);
            if (!Directory.Exists(diName))
            {
                return result;
            }

            // Subfolders whose names fail the year check, such as "tmp" or "20245", are skipped,
            // not searched; the loop stops at the first year with a hit.
            foreach (string dsYear in Directory.GetDirectories(diName))
            {
                string year = new DirectoryInfo(dsYear).Name;
                if (CheckDate((int)CheckDateType.Year, year) && FileSearch(argStrDailyPT, year))
                {
                    // ファイルが存在するのでループ抜けます
                    result = true;
                    break;
                }
            }

            return result;
        }

        //=====================================================================================
        // メソッド名　：FileSearch()
        // 機能概要　　：指定されたディレクトリ内にファイルが存在するかどうか確認する
        // パラメータ　：argStrDailyPT = ディレクトリ名（日計部名）
        //               argStrYear = ディレクトリ名（年）
        // 関数値　　　：true=ファイルが存在（できた）ときに返される
        //=====================================================================================
        public bool FileSearch(string argStrDailyPT, string argStrYear)
        {
            bool result = false;

            // The year is validated again here because this overload is public and callers may
            // pass any string; "2024" passes, while "24" fails on length and "abcd" fails
            // conversion.
            if (!CheckDate((int)CheckDateType.Year, argStrYear))
            {
                return result;
            }

            // The year folder path is built from the numeric year, so it depends on how
            // CreateDirName formats that number, not on the original string.
            string diName = new XZDataClass().CreateDirName(PathClass.RootDir, argStrDailyPT, Convert.ToInt32(argStrYear));
            if (!Directory.Exists(diName))
            {
                return result;
            }

            foreach (string dsMonth in Directory.GetDirectories(diName))
            {
                string month = new DirectoryInfo(dsMonth).Name;
                // Month folders must be exactly two characters and in 1 to 12, so "1" or "13" are
                // skipped even if they contain files.
                if (CheckDate((int)CheckDateType.Month, month) && FileSearch(argStrDailyPT, argStrYear, month))
                {
                    // ファイルが存在するのでループ抜けます
                    result = true;
                    break;
                }
            }
            return result;
        }

        //=====================================================================================
        // メソッド名　：FileSearch()
        // 機能概要　　：指定されたファイルが存在するかどうか確認する
        // パラメータ　：argStrDailyPT = ディレクトリ名（日計部名）
        //               argStrYear = ディレクトリ名（年）
        //               argStrMonth = ディレクトリ名（月）
        // 関数値　　　：true=ファイルが存在（できた）ときに返される
        //=====================================================================================
        public bool FileSearch(string argStrDailyPT, string argStrYear, string argStrMonth)
        {
            bool result = false;

            // Both checks run before Convert.ToInt32 so invalid text returns false instead of
            // throwing.
            if (!CheckDate((int)CheckDateType.Year, argStrYear))
            {
                return result;
            }
            if (!CheckDate((int)CheckDateType.Month, argStrMonth))
            {
                return result;
            }

            string diName = new XZDataClass().CreateDirName(PathClass.RootDir, argStrDailyPT,
                Convert.ToInt32(argStrYear), Convert.ToInt32(argStrMonth));
            if (!Directory.Exists(diName))
            {
                return result;
            }

            // Only files directly inside the month folder are examined, not subfolders; a file
            // counts when AnalyzeDataName leaves StrXZ non-null, meaning its name was recognised.
            foreach (string fiName in Directory.GetFiles(diName))
            {
                XZDataClass.XZFILE_ITEM_TABLE xzFI = new XZDataClass().AnalyzeDataName(
                    new DirectoryInfo(fiName).Name);
                if (xzFI.StrXZ != null)
                {
                    // XZファイルが存在するのでループ抜けます
                    result = true;
                    break;
                }
            }
            return result;
        }

        //=====================================================================================
        // メソッド名　：FileSearch()
        // 機能概要　　：指定されたファイルが存在するかどうか確認する
        // パラメータ　：argStrDailyPT = ディレクトリ名（日計部名）
        //               argStrYear = ディレクトリ名（年）
        //               argStrMonth = ディレクトリ名（月）
        //               argStrDay = ディレクトリ名（日）
        // 関数値　　　：true=ファイルが存在（できた）ときに返される
        //=====================================================================================
        public bool FileSearch(string argStrDailyPT, string argStrYear, string argStrMonth, string argStrDay)
        {
            bool result = false;


            // All three parts are validated; the directory path is built from year and month
            // alone.
            if (!CheckDate((int)CheckDateType.Year, argStrYear))
            {
                // Each failed check returns false at once, so later checks and all directory
                // access are skipped.
                return result;
            }
            if (!CheckDate((int)CheckDateType.Month, argStrMonth))
            {
                return result;
            }
            // Day is bounded only to 1 to 31, so "31" passes for any month; an impossible date
            // such as February 31 simply finds no matching file.
            if (!CheckDate((int)CheckDateType.Day, argStrDay))
            {
                return result;
            }

            string diName = new XZDataClass().CreateDirName(PathClass.RootDir, argStrDailyPT, 
                Convert.ToInt32(argStrYear), Convert.ToInt32(argStrMonth));
            if (!Directory.Exists(diName))
            {
                return result;
            }

            // Day-level match goes through the month folder's files, as the month form does, and
            // needs both a parsed XZ name and a day equal to argStrDay.
            foreach (string dName in Directory.GetFiles(
                new XZDataClass().CreateDirName(PathClass.RootDir, argStrDailyPT, 
                Convert.ToInt32(argStrYear), Convert.ToInt32(argStrMonth))))
            {
                XZDataClass.XZFILE_ITEM_TABLE xzFI = new XZDataClass().AnalyzeDataName(
                    new DirectoryInfo(dName).Name);
                // The day is compared as a number, so the two-digit "05" matches day 5.
                if (xzFI.StrXZ != null && Convert.ToInt32(argStrDay) == xzFI.Day)
                {
                    // XZファイルが存在するのでループ抜けます
                    result = true;
                    break;
                }
            }

            return result;
        }

        //=====================================================================================
        // メソッド名　：CheckDate()
        // 機能概要　　：受け取った値が正しい日付かチェックする
        // パラメータ　：argCheckDateType = 年/月/日のどれかをチェック            
        //               argValue = チェックする値
        // 関数値　　　：正しい日付かどうか
        //=====================================================================================
        public bool CheckDate(int argCheckDateType, string argValue)
        {
            // Any failure inside the try, including a null argValue, non-numeric text or an
            // out-of-range value, is caught and turned into false, so CheckDate never throws.
            bool result = false;

            try
            {
                // 文字数チェック（年は4桁、月日は2桁）
                int len = argCheckDateType == (int)CheckDateType.Year ? 4 : 2;
                // Example: month "07" has length 2, converts to 7 and lies in 1 to 12, so it
                // returns true; "7" fails here on length.
                if (argValue.Length != len)
                {
                    throw new Exception();
                }

                // 数値チェック
                int val = Convert.ToInt32(argValue);
                // 月数値チェック
                if (argCheckDateType == (int)CheckDateType.Month)
                {
                    if (val < 1 || 12 < val)
                    {
                        throw new Exception();
                    }
                }
                // 日数値チェック
                if (argCheckDateType == (int)CheckDateType.Day)
                {
                    // Types other than Month and Day get no range check, and any type other than
                    // Year uses the two-character length rule.
                    if (val < 1 || 31 < val)
                    {
                        throw new Exception();
                    }
                }

                result = true;
            }
            catch
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Callers cast these values to int for CheckDate's argCheckDateType; only Year selects the
        /// four-character length.
        /// </summary>
        public enum CheckDateType
        {
            Year = 0,
            Month = 1,
            Day = 2
        }
    }
}
