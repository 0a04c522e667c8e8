using System;
using Microsoft.Win32;
using System.Windows.Forms;

namespace TALSALIN.Sale
{
	/// <summary>
	/// ヘルプ操作クラス
	/// </summary>
	public class HelpClass
	{
		// ヘルプ格納ディレクトリ名
		private static string HELP_DIR = "Help";
		// ヘルプファイル拡張子
		private static string HELP_FILE_EXT = ".pdf";

		/// <summary>
		/// 選択されたアプリケーションのヘルプを表示する。
		/// </summary>
		/// <param name="argStrRoot">アプリケーションのルートパス</param>
		/// <param name="argStrEcrName">アプリケーション名</param>
		/// <param name="argStrTitle">メッセージボックスに表示するタイトル</param>
		public void ViewHelp(string argStrRoot, string argStrEcrName, string argStrTitle)
		{
			// Builds root\Help\<name>.pdf; the root is expected without a trailing backslash, or
			// the path gets a doubled separator.
			string strHelp = string.Format("{0}\\{1}\\{2}{3}",
											argStrRoot,
											HELP_DIR,
											argStrEcrName,
											HELP_FILE_EXT);
			try {
				// ヘルプファイルの存在有無をチェック
				if (!System.IO.File.Exists(strHelp)) {
					// メッセージ取得
					MessageClass cMsg = new MessageClass();
					// Every failure is thrown as an Exception whose text is the message, so the
					// outer catch shows one error box instead of letting it escape.
					throw new System.Exception(cMsg.GetMessage(0, (int)MessageClass.ErrNumber.HelpViewError)); // ヘルプ表示失敗
				}

				// Acrobat Readerの存在有無をチェック
				RegistryKey rk = Registry.LocalMachine.OpenSubKey("Software\\Classes\\.pdf", false);
				// A missing .pdf registration key is taken to mean no PDF viewer is installed.
				if (rk == null){
					// メッセージ取得
					MessageClass cMsg = new MessageClass();
					throw new System.Exception(cMsg.GetMessage(0, (int)MessageClass.ErrNumber.AcrobatRNotInst)); // Acrobat Reader
				}
				// The key is only probed for existence and closed at once; its values are never
				// read.
				rk.Close();
				try {
					// Opens the file through the shell association, so the registered PDF handler
					// is launched rather than a fixed program.
					System.Diagnostics.Process.Start(strHelp);
				} catch {
					// メッセージ取得
					MessageClass cMsg = new MessageClass();
					throw new System.Exception(cMsg.GetMessage(0, (int)MessageClass.ErrNumber.HelpViewError)); // ヘルプ表示失敗
				}
			} catch (System.Exception exc){
				// メッセージボックス表示
				System.Windows.Forms.MessageBox.Show(exc.Message,
													argStrTitle,
													System.Windows.Forms.MessageBoxButtons.OK,
													System.Windows.Forms.MessageBoxIcon.Error);
			}
		}
	}
}
