/*
 * Loads a comma-separated register data file into two ListViews. The first HEADER_LINE lines
 * become rows of HeaderList, and the following lines become rows of DataSecList. Each field is
 * split on commas and has backslashes and double quotes trimmed from both ends. ReadText returns
 * true, or false if any exception occurs.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace TALSALIN.Sale
{
	/// <summary>
	/// レジデータ読込クラス
	/// </summary>
	public class ReadEcrDataClass
	{
		/// <summary>
		/// Exactly three lines are read as the header. If the file is shorter, ReadLine returns
		/// null, Split throws, and ReadText returns false.
		/// </summary>
		private const int HEADER_LINE = 3;
		public const string ECRDATA_EXT = ".csv";
		public ListView HeaderList;
		public ListView DataSecList;

		public ReadEcrDataClass()
		{
			// ListView の初期化
			HeaderList = new ListView();
			DataSecList = new ListView();
		}

		// データ取得処理
		public bool ReadText(string argStrFile)
		{
			bool RtnStatus = true;				                            // 戻り値
			string strWork;
			string[] strSep;
			ListViewItem wListItem;
			StreamReader objStreamReader = null;

			try {
				// Code page 932 is the Japanese Shift-JIS encoding.
				objStreamReader = new StreamReader(argStrFile, Encoding.GetEncoding(932));
				// テキストデータ読み込み

				// ヘッダ部の挿入
				for (int i = 0; i < HEADER_LINE; i++) {
					strWork = objStreamReader.ReadLine();					//１行読み込み
					strSep = strWork.Split(',');							//読み込んだ文字列をセパレータで区切る

					wListItem = HeaderList.Items.Add(DataTrim(strSep[0]));
					for (int iCnt = 1; iCnt < strSep.Length; iCnt++) {
						wListItem.SubItems.Add(DataTrim(strSep[iCnt]));
					}
				}

				// データ部の挿入
				while (true) {
					// 次の文字がない場合は終了
					if (objStreamReader.Peek() < 0) {
						break;
					}
					strWork = objStreamReader.ReadLine();					//１行読み込み
					// An empty line ends the data section, so any rows after a blank line are not
					// loaded.
					if (strWork == null || strWork.Length == 0) {
						break;
					}
					strSep = strWork.Split(',');							//読み込んだ文字列をセパレータで区切る

					wListItem = DataSecList.Items.Add(DataTrim(strSep[0]));
					for (int iCnt = 1; iCnt < strSep.Length; iCnt++) {
						wListItem.SubItems.Add(DataTrim(strSep[iCnt]));
					}
				}
			} catch {
				// Rows added before the failure stay in both lists.
				RtnStatus = false;
			} finally {
				if (objStreamReader != null) {
					objStreamReader.Close();
				}
			}
			return RtnStatus;
		}

		// 行頭、行末の\と"を消す
		private string DataTrim(string argStrSource)
		{
			// Trimming removes every leading and trailing match, so a field written as "123" or
			// \"123\" becomes 123.
			char[] trimWord = {'\\','\"'};
			argStrSource = argStrSource.TrimStart(trimWord);
			argStrSource = argStrSource.TrimEnd(trimWord);
			return argStrSource;
		}
	}
}
