/*
 * Builds Excel reports from C_COMW.EXE output for a list of report IDs. CreateReport recreates the
 * temp folder, starts Excel, and launches the worker thread. It then drains the shared queue,
 * waking on the worker's event or every EVENT_TIMER milliseconds. Each queued ID has its result
 * files located and passed to ViewReport, which picks a viewer class by ID. For Z runs the files
 * are also copied to a dated archive folder, and the temp files are deleted. The loop ends on
 * NORMALEND or throws on any error text. A second CreateReport overload draws one report from
 * files that already exist.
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
    /// CV10用の帳票作成アプリクラス
    /// </summary>
    public class CreateReportClass
    {
        /// <summary>
        /// イベントタイマ(単位：ms)
        /// </summary>
        public const int EVENT_TIMER = 5000;

        /// <summary>
        /// C_ComwThread用のスレッドイベント
        /// </summary>
        private AutoResetEvent SyncC_ComwThread;

        /// <summary>
        /// 新規作成した帳票数
        /// </summary>
        public int ViewReportCnt;

        /// <summary>
        /// CV10用帳票作成アプリクラス
        /// </summary>
        public CreateReportClass()
        {
            // 新規作成した帳票数
            this.ViewReportCnt = 0;
        }

        /// <summary>
        /// デストラクタ
        /// </summary>
        ~CreateReportClass()
        {
            // Exceptions in the finalizer are swallowed so they cannot escape the finalizer
            // thread.
            try
            {
                this.Dispose(false);
            }
            catch
            {
            }
        }

        /// <summary>
        /// 破棄 (Dispose Disposeメソッド パターンを実装するには)
        /// </summary>
        public void Dispose()
        {
            try
            {
                // Dispose(true) runs with any exception swallowed.
                this.Dispose(true);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Dispose(bool disposing)
        /// The Dispose(bool disposing) executes in two distinct scenarios. If disposing equals true, the method has been called directly or indirectly by a user’s code and managed and unmanaged resources can be disposed. If disposing equals false, the method has been called by the runtime from inside the finalizer, so only unmanaged resources will be disposed.
        /// </summary>
        /// <param name="argDisposing">true:マネージド・アンマネージド双方のリソースを開放、false:アンマネージドリソースだけを開放</param>
        protected void Dispose(bool argDisposing)
        {
            try
            {
                // The only work is suppressing finalization when called from Dispose; the
                // finalizer path, with false, does nothing.
                if (argDisposing)
                {
                    System.GC.SuppressFinalize(this);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Excel起動
        /// </summary>
        private void StartExcel()
        {
            // Excel起動
            ExcelClass.StartExcel();

            // Excelブック新規作成
            ExcelClass.CreateBook();
        }

        /// <summary>
        /// Excel終了
        /// </summary>
        private void CloseExcel(bool argCloseFlg)
        {
            // The book is closed before Excel, and both get the same flag. Callers pass true when
            // nothing should be kept: zero reports made, or a failure in the single-report
            // overload.
            ExcelClass.CloseBook(argCloseFlg);
            ExcelClass.CloseExcel(argCloseFlg);
        }

        /// <summary>
        /// CV10用の帳票作成アプリ
        /// </summary>
        /// <param name="argStrXZ">X/Z区分</param>
        /// <param name="argStrDailyPT">DAILY/PT1/PT2</param>
        /// <param name="argStrReportId">レポート部門ID</param>
        public void CreateReport(string argStrXZ, string argStrDailyPT, string[] argStrReportId)
        {
            // スレッド間のデータ交換を行うキュー
            QueueClass wQueue = new QueueClass();

            // スレッドイベントの作成
            this.SyncC_ComwThread = new AutoResetEvent(false);

            // 新規作成した帳票数をクリア
            int wNewReport = 0;

            // The worker is kept so that a failure below can stop it before it starts C_COMW.EXE
            // for the remaining IDs.
            C_ComwThreadClass wC_ComwThread = null;

            // Recreating the temp folder empties any files left from an earlier run. The time is
            // taken once before the loop, so every Z archive copy in this run uses the same year,
            // month and day. The finally block below always closes Excel, removes the temp folder
            // and stores the report count, after either a normal break or an error.
            try
            {
                // 一時作業ディレクトリの作成
                string wStrTempDir = new TempClass().CreateDir(PathClass.RootDir_TALSALIN);

                // Excel起動
                this.StartExcel();

                // C_Comwスレッドクラスの作成
                wC_ComwThread = new C_ComwThreadClass(argStrXZ, argStrDailyPT, argStrReportId, this.SyncC_ComwThread, wStrTempDir, wQueue);

                // システム日時を退避
                DateTime wDt = System.DateTime.Now;

                // 終了条件を待つ
                while (true)
                {
                    // キューの読み込み
                    int wQueueCnt = wQueue.QueueCount();

                    // キューにデータがなかった場合
                    if (wQueueCnt == 0)
                    {
                        // タイマーイベント
                        if (this.SyncRspWait(CreateReportClass.EVENT_TIMER) == false)
                        {
                            // On a timeout the loop just checks the queue count again. There is no
                            // overall time limit; only NORMALEND or error text ends the loop.
                            continue;
                        }
                    }

                    // キューからスタック情報を取り出す
                    string wStrCmd = wQueue.Dequeue();

                    // An AutoResetEvent stays set when several Set calls arrive before a wait, so
                    // a wait can return true after those items were already drained. Dequeue then
                    // returns null, which is ignored.
                    if (wStrCmd == null)
                    {
                    }
                    // 終了報告
                    else if (wStrCmd.Length == 0)
                    {
                    }
                    // C_COMW.EXE終了報告
                    else if (wStrCmd == C_ComwThreadClass.NORMALEND)
                    {
                        // The worker queues NORMALEND only after its last ID, so reaching it means
                        // every queued ID has already been handled.
                        break;
                    }
                    else
                    {
                        // エラーチェック
                        try
                        {
                            // Numeric text is a report ID. Anything else is the worker's exception
                            // message and is rethrown as this run's error.
                            Convert.ToInt32(wStrCmd);
                        }
                        catch
                        {
                            throw new Exception(wStrCmd);
                        }

                        // ディレクトリ名作成
                        string wStrFileXZ = string.Format("{0}\\{1}", wStrTempDir, new TempClass().CreateFileName(true, Convert.ToInt32(wStrCmd)));

                        // ファイルの存在チェック
                        if (File.Exists(wStrFileXZ) == false)
                        {
                            // A report whose XZ result file is missing is skipped and not counted.
                            continue;
                        }

                        // プログラム情報テキストファイル名作成
                        int wPgmId = new ReportIdClass().XZIdToPgmId(Convert.ToInt32(wStrCmd));
                        string wStrFilePGM = null;
                        // This is the same condition the worker used to decide on a program run,
                        // so the path is built only when that file should exist. For DAILY it
                        // stays null.
                        if ((argStrDailyPT != "DAILY") && (wPgmId > 0))
                        {
                            wStrFilePGM = string.Format("{0}\\{1}", wStrTempDir, new TempClass().CreateFileName(false, wPgmId));

                            // ファイルの存在チェック
                            if (File.Exists(wStrFilePGM) == false)
                            {
                                // A missing program file skips the whole report, including its XZ
                                // file.
                                continue;
                            }
                        }

                        // 帳票ファイル作成
                        this.ViewReport(argStrXZ, argStrDailyPT, Convert.ToInt32(wStrCmd), wStrFileXZ, wStrFilePGM);

                        // Z日報の場合、所定のフォルダにXZ区分、DAILY/PT、帳票ごとに保管する
                        if (argStrXZ == "Z")
                        {
                            // フォルダ作成
                            string wStrSaveFolder = new XZDataClass().CreateSaveDir(PathClass.RootDir, argStrDailyPT, wDt.Year, wDt.Month);

                            // XZデータ退避
                            File.Copy(wStrFileXZ, string.Format("{0}\\{1}", wStrSaveFolder, new XZDataClass().CreateSaveFileName(argStrXZ, argStrDailyPT, Convert.ToInt32(wStrCmd), wDt.Day, wStrSaveFolder)), true);

                            // ProgramデータがあればPrgramデータ退避
                            if (wStrFilePGM != null)
                            {
                                // The XZ copy gets a name from XZDataClass.CreateSaveFileName,
                                // which adds an A–Z suffix to keep earlier saves from the same
                                // day. The program copy uses the fixed PT_NNN.csv name, so it
                                // overwrites any earlier copy of that name.
                                File.Copy(wStrFilePGM, string.Format("{0}\\{1}", wStrSaveFolder, new PGMDataClass().CreateSaveFileName(wPgmId)), true);
                            }
                        }

                        // 一時ファイルの削除
                        if ((wStrFileXZ != null) && (File.Exists(wStrFileXZ)))
                        {
                            // Temp files are deleted once used. Only the worker's next files for
                            // later IDs stay in the folder.
                            File.Delete(wStrFileXZ);
                        }

                        // 一時ファイルの削除
                        if ((wStrFilePGM != null) && (File.Exists(wStrFilePGM)))
                        {
                            File.Delete(wStrFilePGM);
                        }

                        // 新規作成した帳票数を更新
                        wNewReport++;
                    }
                }
            }
            catch (Exception e)
            {
                // 残りのC_COMW.EXE呼び出しを止める
                if (wC_ComwThread != null)
                {
                    // Aborting the worker stops it from launching C_COMW.EXE for the IDs not yet
                    // processed.
                    wC_ComwThread.ThreadObj.Abort();
                }

                // Only the message is passed on; the original exception's type and stack are not.
                throw new Exception(e.Message);
            }
            finally
            {
                // Excel終了（帳票が0ならファイルは作成しない）
                CloseExcel(wNewReport == 0);

                // 一時フォルダ削除
                new TempClass().DelDir(PathClass.RootDir_TALSALIN);

                // 新規作成した帳票数設定
                this.ViewReportCnt = wNewReport;
            }
        }

        /// <summary>
        /// CV10用の帳票作成アプリ
        /// </summary>
        /// <param name="argStrXZ">X/Z区分</param>
        /// <param name="argStrDailyPT">DAILY/PT1/PT2</param>
        /// <param name="argReportId">レポートID</param>
        /// <param name="argStrFileXZ">XZファイル</param>
        /// <param name="argStrFilePGM">Programファイル</param>
        public void CreateReport(string argStrXZ, string argStrDailyPT, int argReportId, string argStrFileXZ, string argStrFilePGM)
        {
            // The flag stays false on success, so CloseExcel(false) runs. A failure sets it to
            // true before the finally block runs.
            bool wReleaseFlg = false;
            try
            {
                // Excel起動
                this.StartExcel();

                // 帳票表示
                this.ViewReport(argStrXZ, argStrDailyPT, argReportId, argStrFileXZ, argStrFilePGM);

            }
            catch (Exception e)
            {
                wReleaseFlg = true;
                throw new Exception(e.Message);
            }

            finally
            {
                // This runs on both paths, so Excel is closed even when ViewReport throws.
                CloseExcel(wReleaseFlg);
            }
        }


        /// <summary>
        /// 帳票ごとの新規作成ロジック
        /// </summary>
        /// <param name="argStrXZ">X/Z区分</param>
        /// <param name="argStrDailyPT">DAILY/PT1/PT2</param>
        /// <param name="argReportId">帳票ID</param>
        /// <param name="argStrFileXZ">XZデータ</param>
        /// <param name="argStrFilePGM">プログラム情報データ</param>
        private void ViewReport(string argStrXZ, string argStrDailyPT, int argReportId, string argStrFileXZ, string argStrFilePGM)
        {
            // An empty program path is turned into null, so the viewers only ever get null or a
            // real path.
            if ((argStrFilePGM != null) && (argStrFilePGM.Length == 0))
            {
                argStrFilePGM = null;
            }

            // These are the same seven IDs that XZDataClass.AnalyzeDataName accepts. Each viewer
            // gets the TitleClass report name and the same argument order.
            switch (argReportId)
            {
                case 11:    // 固定合計
                    ViewFixTotalClass.ViewReport(new TitleClass().GetReportName(argReportId), argStrFileXZ, argStrFilePGM, argStrXZ, argStrDailyPT);
                    break;

                case 12:    // 取引点数
                    ViewDealingsClass.ViewReport(new TitleClass().GetReportName(argReportId), argStrFileXZ, argStrFilePGM, argStrXZ, argStrDailyPT);
                    break;

                case 14:    // ＰＬＵ部門
                    ViewPluClass.ViewReport(new TitleClass().GetReportName(argReportId), argStrFileXZ, argStrFilePGM, argStrXZ, argStrDailyPT);
                    break;

                case 15:    // ＰＯＳ部門
                    ViewSectionClass.ViewReport(new TitleClass().GetReportName(argReportId), argStrFileXZ, argStrFilePGM, argStrXZ, argStrDailyPT);
                    break;

                case 17:    // ＰＥＲＳＯＮ
                    ViewPersonClass.ViewReport(new TitleClass().GetReportName(argReportId), argStrFileXZ, argStrFilePGM, argStrXZ, argStrDailyPT);
                    break;

                case 19:    // 時刻統計
                    ViewTimeClass.ViewReport(new TitleClass().GetReportName(argReportId), argStrFileXZ, argStrFilePGM, argStrXZ, argStrDailyPT);
                    break;

                case 20:    // 月計
                    ViewMonthClass.ViewReport(new TitleClass().GetReportName(argReportId), argStrFileXZ, argStrFilePGM, argStrXZ, argStrDailyPT);
                    break;
                default:
                    // An ID not listed throws with the calling frame's file name and line number.
                    StackFrame sf = new StackFrame(1, true);
                    throw new Exception(string.Format("{0} : {1}", sf.GetFileName(), sf.GetFileLineNumber()));
            }
        }

        /// <summary>
        ///メインスレッドをタイマーイベント(argTimer)または、別スレッドからのイベント通知まで待たせる
        /// </summary>
        /// <param name="argTimer">タイマー時間(単位：ms)</param>
        /// <returns>true:正常終了、false:タイムアウト</returns>
        private bool SyncRspWait(int argTimer)
        {
            // WaitOne returns true when the worker's Set released it, which also resets the event,
            // and false after argTimer milliseconds.
            return this.SyncC_ComwThread.WaitOne(argTimer, false);
        }
    }
}
