/*
 * Finds, reads and names program-data files under a root folder. CreateFixTotalName prefers the
 * FILE001P.TXT file in the PROGRAM subfolder and falls back to DEFAULT\001. ReadFixTotal loads a
 * given file through ReadEcrDataClass and returns its header and data lists. CreateSaveFileName
 * gives the archive name CreateReportClass uses when copying program data.
 */
using System.IO;
using System.Windows.Forms;

namespace TALSALIN.Sale.CreateReport
{
    /// <summary>
    /// プログラム情報データクラス
    /// </summary>
    public class PGMDataClass
    {
        /// <summary>
        /// 固定合計
        /// </summary>
        private const string FIXTOTAL_FILENAME = "FILE001P.TXT";

        /// <summary>
        /// プログラム情報フォルダ
        /// </summary>
        private const string PROGRAM_PATH = "PROGRAM";

        /// <summary>
        /// デフォルトパス
        /// </summary>
        private const string DEFAULT_PATH = "DEFAULT\\001";

        /// <summary>
        /// 保存ファイル名フォーマット
        /// </summary>
        private const string SAVEFORMAT = "PT_{0:000}{1}";

        /// <summary>
        /// プログラム情報パス
        /// </summary>
        /// <param name="argDefault">デフォルトか</param>
        /// <param name="argStrRoot">CV10運用フォルダ</param>
        /// <returns></returns>
        private string CreateDirName(bool argDefault, string argStrRoot)
        {
            string path = null;

            // True selects root\DEFAULT\001 and false selects root\PROGRAM.
            if (argDefault)
            {
                path = string.Format("{0}\\{1}", argStrRoot, DEFAULT_PATH);
            }
            else
            {
                path = string.Format("{0}\\{1}", argStrRoot, PROGRAM_PATH);
            }
            return path;
        }

        /// <summary>
        /// 固定合計の全角ファイルパス
        /// </summary>
        /// <returns>固定合計のファイルパス</returns>
        public string CreateFixTotalName(string argStrRoot)
        {
            string path = null;

            // ファイルパス
            path = string.Format("{0}\\{1}", CreateDirName(false, argStrRoot), FIXTOTAL_FILENAME);

            // 存在チェック
            if (File.Exists(path) == false)
            {
                // 全角デフォルトパス
                path = string.Format("{0}\\{1}", CreateDirName(true, argStrRoot), FIXTOTAL_FILENAME);
            }
            return path;
        }

        /// <summary>
        /// 固定合計の読込み処理
        /// </summary>
        /// <param name="argStrFileName">ファイル名</param>
        /// <param name="argHeaderList">ヘッダ</param>
        /// <param name="argDataSecList">データ</param>
        public bool ReadFixTotal(string argStrFileName, out ListView argHeaderList, out ListView argDataSecList)
        {
            // Both outputs are set first so a missing file returns false with two nulls.
            // Exceptions thrown while reading the text propagate to the caller.
            argHeaderList = null;
            argDataSecList = null;

            bool ret = false;

            // ファイルが存在する場合
            if (File.Exists(argStrFileName))
            {
                // 読み込み処理
                ReadEcrDataClass wEcrData = new ReadEcrDataClass();

                // テキストファイル読み込み
                wEcrData.ReadText(argStrFileName);

                // ヘッダ情報をリストビュー形式に変換
                argHeaderList = wEcrData.HeaderList;

                // データ情報をリストビュー形式に変換
                argDataSecList = wEcrData.DataSecList;

                ret = true;
            }

            return ret;
        }

        /// <summary>
        /// プログラム情報の保存ファイル名
        /// </summary>
        /// <param name="argReportId">帳票ID</param>
        /// <returns>プログラム情報の保存ファイル名</returns>
        public string CreateSaveFileName(int argReportId)
        {
            string path = null;

            // The ID is padded to at least three digits: 7 gives "PT_007.csv" and 1234 gives
            // "PT_1234.csv".
            path = string.Format(SAVEFORMAT, argReportId, ".csv");

            return path;
        }

        /// <summary>
        /// データ種別項目のテーブル
        /// </summary>
        public enum DataListId
        {
            /// <summary>
            /// レコードタイプ
            /// </summary>
            Rec = 0,

            /// <summary>
            /// 文字イメージ
            /// </summary>
            Chara = 1
        }
    }
}
