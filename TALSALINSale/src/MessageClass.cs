/*
 * Turns a message kind and a message number into display text. Callers pass a MsgClass value and
 * an ErrNumber or GuidanceNumber value, both cast to int. HelpClass does this with (0,
 * HelpViewError). GetMessage runs the switch that matches the kind and returns the text for the
 * number. MessageIdEnum reuses some ErrNumber values, so those notices resolve to the same error
 * texts. An unknown kind or number yields the fallback text.
 */
namespace TALSALIN.Sale
{
	/// <summary>
	/// メッセージ操作クラス
	/// </summary>
	public class MessageClass
	{
		// メッセージ種別
		public enum MsgClass{
			/// <summary>
			/// Error is 0 and Guidance is 1. GetMessage checks argMsgClass against these values,
			/// which is why HelpClass's literal 0 selects error text.
			/// </summary>
			Error, 					// エラー
			Guidance,				// ガイダンス
		}

		// エラー番号
		public enum ErrNumber{
			/// <summary>
			/// Error numbers start at 1 and run in declaration order, so inserting a member
			/// renumbers every later one.
			/// </summary>
			EcrError_Retry = 1,		// 通信異常エラー（中断時でも印刷した種別は精算扱い）
			EcrError_Z,				// 通信異常エラー（中断時、印刷した種別は精算扱いとならない）
			Success,				// 正常終了
			EnvFileError,			// 環境ファイル異常
			C_UtilIniNotFound,		// C_UTIL.INI不存在
			EcrError,				// 通信異常エラー
			Cancel,					// 中断時エラー
			CreateProcError,		// プロセス起動時エラー
			SetupError,				// 設定エラー
			InputValueError,		// 入力値エラー
			XZDataNotFound,			// XZデータ不存在
			ExcelNotInst,			// Excel非導入エラー
			HelpViewError,			// ヘルプ表示失敗
			AcrobatRNotInst,		// Acrobat Reader非導入エラー
			/// <summary>
			/// PrinterError is 15, the last value. Any new number needs its own case in GetMessage,
			/// or it returns the fallback text.
			/// </summary>
			PrinterError,			// プリンタエラー
		}

		// C_ComwThreadClassの通知するメッセージ（ErrNumberのメッセージを指す）
		public enum MessageIdEnum{
			/// <summary>
			/// Each member equals an ErrNumber value. For example, USER_CANCEL is 7, the same as
			/// Cancel, so passing it with MsgClass.Error returns the cancellation text.
			/// </summary>
			NO_PROCESS = ErrNumber.CreateProcError,		// C_COMW.EXEなし（パスを前に付ける）
			USER_CANCEL = ErrNumber.Cancel,				// ユーザによるキャンセル
			NO_READ_XDATA = ErrNumber.EcrError_Retry,	// Xデータ読込失敗
			NO_READ_ZDATA = ErrNumber.EcrError_Z,		// Zデータ読込失敗
		}

		// ガイダンス番号
		public enum GuidanceNumber{
			/// <summary>
			/// Guidance numbers also start at 1 and overlap ErrNumber values. The kind decides the
			/// text: (1, 1) asks to receive settings, while (0, 1) reports a failed transfer.
			/// </summary>
			RcvEcrData = 1,			// レジデータ受信
			SndEcrData,				// レジデータ送信
			Z,						// Z動作
			X,						// X動作
			Setup,					// 設定
			Initialize,				// 初期化
			Search,					// 検索
		}

		//	機　能　メッセージを返します
		//
		//	引　数　argMsgClass：メッセージ種別
		//		　　argNumber  ：メッセージ番号
		//    戻り値　GetMessage：メッセージ
		//
		public string GetMessage(int argMsgClass, int argNumber)
		{
			// This fallback is returned unchanged when argMsgClass matches neither kind, because
			// neither switch then runs.
			string GetMessage = "ErrorCode Not Found";

			// エラーメッセージ
			if (argMsgClass == (int)MsgClass.Error){
				switch (argNumber) {
					case (int)ErrNumber.EcrError_Retry:			
						GetMessage = "通信が異常終了しました。\n再度操作を行って下さい。";
						break;  
    
					case (int)ErrNumber.EcrError_Z:				
						GetMessage = "通信が異常終了しました。\n帳票が作成されなかった種別は精算されていません。";
						break;  
        
					case (int)ErrNumber.Success:				
						GetMessage = "正常終了しました。";
						break;

					case (int)ErrNumber.EnvFileError:			
						GetMessage = "環境ファイルに問題があります。";
						break;  

					case (int)ErrNumber.C_UtilIniNotFound:		
						GetMessage = "C_UTIL.INIが見つかりません。";
						break;  

					case (int)ErrNumber.EcrError:				
						// The %d placeholder is returned as is, since this method fills in no
						// value.
						GetMessage = "レジスターとの通信に失敗しました(%d)。";
						break;  

					case (int)ErrNumber.Cancel:					
						GetMessage = "操作はユーザによりキャンセルされました。";
						break;  

					case (int)ErrNumber.CreateProcError:		
						// This text starts mid-sentence and only reads as a full message once
						// something is put in front of it.
						GetMessage = "の実行に失敗しました。";
						break;

					case (int)ErrNumber.SetupError:				
						GetMessage = "設定の保存に失敗しました。";
						break;  

					case (int)ErrNumber.InputValueError:		
						GetMessage = "入力値が不正です。";
						break;  
        
					case (int)ErrNumber.XZDataNotFound:			
						GetMessage = "データが存在しません。";
						break;  

					case (int)ErrNumber.ExcelNotInst:			
						GetMessage = "MS-Excelがインストールされていません。";
						break;

					case (int)ErrNumber.AcrobatRNotInst:
						// The two parts are joined with a newline, so the text shows as two lines.
						GetMessage = string.Format("{0}\n{1}", "ヘルプを表示できません。", "添付ＣＤ－ＲＯＭ内の Readme.txt を参照して下さい。");
						break;  

					case (int)ErrNumber.HelpViewError:			
						GetMessage = "ヘルプの起動に失敗しました。";
						break;

					case (int)ErrNumber.PrinterError:			
						GetMessage = "プリンタへの出力に失敗しました。";
						break;

					default:
						GetMessage = "ErrorCode Not Found";
						break;
				}
			}

			// ガイダンスメッセージ
			if (argMsgClass == (int)MsgClass.Guidance){
				switch (argNumber) {
					case (int)GuidanceNumber.RcvEcrData:		// レジデータ受信
						GetMessage = "レジスタから設定を受信します。\n実行しますか？";
						break;

					case (int)GuidanceNumber.SndEcrData:		// レジデータ送信
						GetMessage = "レジスタへ設定を送信します。\n実行しますか？";
						break;

					case (int)GuidanceNumber.Z:					//	Z動作（精算実行）
						GetMessage = "精算を行うとレジスタ内のデータはクリアされます。\n実行しますか？";
						break;

					case (int)GuidanceNumber.X:					//	X動作（点検実行）
						GetMessage = "点検を行ってもレジスタ内のデータはクリアされません。\n実行しますか？";
						break;

					case (int)GuidanceNumber.Setup:				//　設定
						GetMessage = "設定を保存します。よろしいですか？";
						break;

					case (int)GuidanceNumber.Initialize:		// 初期化
						GetMessage = "[初期設定に戻す]を実行しますか？";
						break;

					case (int)GuidanceNumber.Search:
						GetMessage = "検索が完了しました。";
						break;

					default:
						GetMessage = "ErrorCode Not Found";
						break;
				}
			}
			return GetMessage;
		}
	}
}
