/*
 * Runs the external C_COMW.EXE on a worker thread, once for each report ID's XZ data and, outside
 * DAILY, once for the ID's program data, writing result files into a temporary folder. The
 * constructor stores the arguments and starts the thread at once, so the caller must already hold
 * the queue and event it passes in. After each ID's runs succeed, the thread puts the ID text on
 * the shared QueueClass and sets the AutoResetEvent. After the last ID it queues NORMALEND. A
 * failure queues the exception message instead and stops the loop. The main thread tells these
 * cases apart by reading each queued string.
 */
using System;
using System.IO;
using System.Threading;
using System.Diagnostics;

using TALSALIN.Sale.CreateXls;
using TALSALIN.Sale.IniFile;


namespace TALSALIN.Sale.CreateReport
{
    /// <summary>
    /// スレッドクラス
    /// </summary>
    public class C_ComwThreadClass
    {
        /// <summary>
        /// C_COMW.EXE
        /// </summary>
        private const string C_COMW = "C_COMW.EXE";

        /// <summary>
        /// スレッド名 : CreateC_ComwThread
        /// </summary>
        public const String THREADNAME = "CreateC_ComwThread";

        /// <summary>
        /// NormalEnd:C_COMW正常終了報告
        /// </summary>
        public const String NORMALEND = "NormalEnd";

        /// <summary>
        /// 終了コード : C_COMW.EXE
        /// </summary>
        private enum C_ComwEndCode
        {
            /// <summary>
            /// Exit code 0 is success and 2 is a user cancel. LoadProcess treats any other value,
            /// including negative ones, as a failed run.
            /// </summary>
            NormalEnd = 0,      /* 正常終了 */
            UserCancel = 2,     /* ユーザによるキャンセル（無視可） */
        }

        /// <summary>
        /// スレッド引数
        ///     X/Z区分
        /// </summary>
        private string ArgStrXZ;

        /// <summary>
        /// スレッド引数
        ///     DAILY/PT1/PT2
        /// </summary>
        private string ArgStrDailyPT;

        /// <summary>
        /// スレッド引数
        ///     レポート部門ID
        /// </summary>
        private string[] ArgStrReportId;

        /// <summary>
        /// スレッド引数
        ///     同期待ちイベント
        /// </summary>
        private AutoResetEvent ArgSyncWaiter;

        /// <summary>
        /// スレッド引数
        ///     一時作業ディレクトリ名
        /// </summary>
        private string ArgStrTempDir;

        /// <summary>
        /// スレッド引数
        ///     コマンドキュー
        /// </summary>
        private QueueClass ArgClQueue;

        /// <summary>
        /// スレッドオブジェクト
        /// </summary>
        public Thread ThreadObj;



        /// <summary>
        /// スレッドクラス
        /// </summary>
        /// <param name="argStrXZ">X/Z区分</param>
        /// <param name="argStrDailyPT">DAILY/PT1/PT2</param>
        /// <param name="argStrReportId">レポート部門ID</param>
        /// <param name="argSyncWaiter">同期待ちイベント</param>
        /// <param name="argStrTempDir">一時作業ディレクトリ名</param>
        /// <param name="argClQueue">コマンドキュー</param>
        public C_ComwThreadClass(
            string argStrXZ,
            string argStrDailyPT,
            string[] argStrReportId,
            AutoResetEvent argSyncWaiter,
            string argStrTempDir,
            QueueClass argClQueue)
        {
            try
            {
                // All fields must be assigned before Start below, because the new thread reads
                // them as soon as it runs.
                this.ArgStrXZ = argStrXZ;
                this.ArgStrDailyPT = argStrDailyPT;
                this.ArgStrReportId = argStrReportId;
                this.ArgSyncWaiter = argSyncWaiter;
                this.ArgStrTempDir = argStrTempDir;
                this.ArgClQueue = argClQueue;

                // The thread starts inside the constructor, so the C_COMW calls may already be
                // running when the constructor returns.
                this.ThreadObj = new System.Threading.Thread(new System.Threading.ThreadStart(this.C_ComwThreadMain));
                this.ThreadObj.Name = THREADNAME;
                this.ThreadObj.Start();
            }
            catch
            {
                // Frame 1 is the method that called this constructor. The new exception carries
                // only that frame's file name and line number; the original message is dropped.
                StackFrame sf = new StackFrame(1, true);
                throw new Exception(string.Format("{0} : {1}", sf.GetFileName(), sf.GetFileLineNumber()));
            }
        }

        /// <summary>
        ///  スレッドメイン関数
        /// </summary>
        public void C_ComwThreadMain()
        {
            try
            {
                // Each usable ID gets its XZ run, and its program run where one applies, before
                // its text is queued and the event is set. The main thread therefore only sees IDs
                // whose result files were already written. The text is queued exactly as given, so
                // "011" goes on the queue and the reader parses it back to 11.
                for (int wCnt = 0; wCnt < this.ArgStrReportId.Length; wCnt++)
                {
                    // Null or empty entries are skipped without any notice to the main thread.
                    if ((this.ArgStrReportId[wCnt] == null) || (this.ArgStrReportId[wCnt].Length == 0))
                    {
                        continue;
                    }

                    int wReportId = -1;
                    try
                    {
                        // Text that Convert.ToInt32 can't parse becomes -1. An entry that
                        // literally reads "-1" is then skipped the same way.
                        wReportId = Convert.ToInt32(this.ArgStrReportId[wCnt]);
                    }
                    catch
                    {
                        wReportId = -1;
                    }
                    if (wReportId == -1)
                    {
                        continue;
                    }

                    // XZデータ呼び出し
                    this.GetXZData(wReportId);

                    // プログラム情報呼び出し
                    int wPgmId = new ReportIdClass().XZIdToPgmId( wReportId );
                    // ReportIdClass maps the XZ ID to a program ID. A program run is made only
                    // outside DAILY and only when that ID is positive; GetPgmData repeats the same
                    // check.
                    if ((this.ArgStrDailyPT != "DAILY") && (wPgmId > 0))
                    {
                        this.GetPgmData(wPgmId);
                    }

                    // キューにレポート部門IDを登録
                    this.ArgClQueue.Enqueue(this.ArgStrReportId[wCnt]);

                    // メインスレッドに通知
                    this.ArgSyncWaiter.Set();
                }

                // キューに終了報告を登録
                this.ArgClQueue.Enqueue(NORMALEND);

                // メインスレッドに通知
                this.ArgSyncWaiter.Set();
            }
            catch(Exception e)
            {
                // Any exception, for example a missing C_COMW.EXE or a failed run, ends the loop
                // at once. Later IDs are not processed and NORMALEND is never queued. The main
                // thread then reads this message, finds it is not a number, and throws it.
                ArgClQueue.Enqueue(e.Message);
                ArgSyncWaiter.Set();
            }
        }

        /// <summary>
        /// XZデータ取得
        /// </summary>
        /// <param name="argId">XZ帳票ID</param>
        private void GetXZData(int argId)
        {
            // 呼び出しプログラム名
            string wStrFileName;
            // The result file is the temp folder plus TempClass.CreateFileName(true, id); for ID
            // 11 that is "XZ_011.csv". CreateReportClass rebuilds the same name to find the file.
            string wStrParam;
            // The arguments are the X/Z flag, the quoted result path, and the sum of
            // DailyPTClass.GetId and the ID, padded to at least two digits (a sum of 5 prints as
            // "05"). Then come -lo, -d with the quoted CUtilIniClass.FilePath, -i and -T.
            wStrFileName = this.CreateC_ComwPath();

            // 呼び出し結果ファイル名
            string wStrResFile = string.Format("{0}\\{1}", this.ArgStrTempDir, new TempClass().CreateFileName(true, argId));

            // 呼び出し引数
            wStrParam = string.Format("{1} {0}{2}{0} {3:00} -lo -d{0}{4}{0} -i -T", '"', this.ArgStrXZ, wStrResFile, new DailyPTClass().GetId(this.ArgStrDailyPT) + argId, CUtilIniClass.FilePath);

            // プロセス読み込み
            LoadProcess(wStrFileName, wStrParam, wStrResFile);
        }

        /// <summary>
        /// プログラムデータ取得
        /// </summary>
        /// <param name="argId">プログラム帳票ID</param>
        private void GetPgmData(int argId)
        {
            // This returns before any process is started for DAILY or a negative ID.
            if ((this.ArgStrDailyPT == "DAILY") || (argId < 0))
            {
                return;
            }

            // 呼び出しプログラム名
            string wStrFileName;
            // The program result file is named with the PGM prefix; ID 7 gives "PGM_007.csv" in
            // the temp folder.
            string wStrParam;
            // The argument line starts with the literal R, then the quoted result path and the
            // program ID padded to at least two digits, followed by the same options as the XZ
            // call.
            wStrFileName = this.CreateC_ComwPath();

            // 呼び出し結果ファイル名
            string wStrResFile = string.Format("{0}\\{1}", this.ArgStrTempDir, new TempClass().CreateFileName(false, argId));

            // 呼び出し引数
            wStrParam = string.Format("R {0}{1}{0} {2:00} -lo -d{0}{3}{0} -i -T", '"', wStrResFile, argId, CUtilIniClass.FilePath);

            // プロセス読み込み
            LoadProcess(wStrFileName, wStrParam, wStrResFile);
        }

        /// <summary>
        /// C_Comw.EXEの呼び出し先
        /// </summary>
        /// <returns>C_Comw.EXEの呼び出し先</returns>
        private string CreateC_ComwPath()
        {
            string wPath;
            // The executable is looked for in the application's startup folder. This is checked
            // again before every run.
            wPath = Path.Combine(System.Windows.Forms.Application.StartupPath, C_COMW);

            // エラー：C_Comw.exeが存在しない
            if (File.Exists(wPath) == false)
            {
                // The message is the full path followed by the text from MessageClass. It is
                // thrown outside LoadProcess, so it reaches the thread's catch as is and is not
                // turned into a read error.
                throw new Exception(string.Format("{0}{1}", wPath, new MessageClass().GetMessage(0, (int)MessageClass.MessageIdEnum.NO_PROCESS)));
            }
            return wPath;
        }

        /// <summary>
        /// 指定したプロセスを起動し、終了を待つ
        /// </summary>
        /// <param name="argStrC_Comw">プロセスのフルパス</param>
        /// <param name="argStrParam">C_Comw.exeの呼出し引数</param>
        /// <param name="argStrResFile">期待するC_Comw.exeの呼出し結果ファイル名</param>
        private void LoadProcess(string argStrC_Comw, string argStrParam, string argStrResFile)
        {
            try
            {
                // プロセス起動用用情報を設定する
                System.Diagnostics.ProcessStartInfo wPSInfo = new System.Diagnostics.ProcessStartInfo();
                // FileInfo splits the path, so the process is started by its bare file name with
                // its own folder as the working directory.
                FileInfo wFi = new FileInfo(argStrC_Comw);

                // 開始するプロセスのファイルパスを設定
                wPSInfo.FileName = wFi.Name;
                // プロセスを起動する（作業）ディレクトリを指定
                wPSInfo.WorkingDirectory = wFi.Directory.FullName;
                // コマンドライン引数を設定
                wPSInfo.Arguments = argStrParam;

                // プロセスを開始する（終了後に解放する）
                using (Process wPS = Process.Start(wPSInfo))
                {
                    // プロセスの終了を待つ
                    wPS.WaitForExit();

                    // キャンセルエラー
                    if (wPS.ExitCode == (int)C_ComwEndCode.UserCancel)
                    {
                        // The using block disposes the Process before the Cancel handler below
                        // runs.
                        throw new Cancel();
                    }

                    // 異常終了
                    if (wPS.ExitCode != (int)C_ComwEndCode.NormalEnd)
                    {
                        // Any exit code other than 0 or 2 counts as a failed run.
                        throw new Exception();
                    }

                    // 結果ファイルの存在チェック
                    if (File.Exists(argStrResFile) == false)
                    {
                        // Exit code 0 alone is not enough; the run only counts if the result file
                        // it was asked to write now exists.
                        throw new Exception();
                    }
                }
            }
            catch (Cancel)
            {
                // A user cancel becomes the USER_CANCEL message. The catch-all below does not see
                // this exception, because sibling catch clauses only guard the try body.
                throw new Exception(new MessageClass().GetMessage(0, (int)MessageClass.MessageIdEnum.USER_CANCEL));
            }
            catch
            {
                // X日報のエラー
                if (this.ArgStrXZ == "X")
                {
                    // Every other failure, including a failed process start, becomes a read-error
                    // message. It is the X message when ArgStrXZ is "X" and the Z message for any
                    // other value.
                    throw new Exception(new MessageClass().GetMessage(0, (int)MessageClass.MessageIdEnum.NO_READ_XDATA));
                }

                // Z日報のエラー
                throw new Exception(new MessageClass().GetMessage(0, (int)MessageClass.MessageIdEnum.NO_READ_ZDATA));
            }
        }
    }
}
