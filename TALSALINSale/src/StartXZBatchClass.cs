using System.IO;
using System.Diagnostics;

namespace TALSALIN.Sale
{
	/// <summary>
	/// データ作成プロセス起動クラス
	/// </summary>
	public class StartXZBatchClass
	{
		private const string	XZ_BATCH = "XZBatch.exe";

		//	機　能　データ作成プロセスの起動
		//
		//	引　数　argRootPath	：ルートパス
		//		　　argStrArg	：引数
		//
		public void Start(string argRootPath, string argStrArg)
		{
			string		strTarget;
			// Path is root\XZBatch.exe.
			strTarget	= string.Format("{0}\\{1}", argRootPath, XZ_BATCH);

			FileInfo		cFInfo	= new System.IO.FileInfo(strTarget);
			Process			cProc	= new Process();

			// Only the file name is given and the working directory is set to its folder.
			cProc.StartInfo.FileName			= cFInfo.Name;			// プロセスの名称
			cProc.StartInfo.WorkingDirectory	= cFInfo.DirectoryName; // 作業ディレクトリを指定
			cProc.StartInfo.Arguments			= argStrArg;			// 引数を指定

			cProc.Start();												// プロセスの起動
			// Blocks the calling thread until the batch exits, so callers on the UI thread freeze
			// meanwhile; the exit code is not checked.
			cProc.WaitForExit();										// プロセスの終了待ち
			cProc.Close();												// プロセスの解放
		}
	}
}
