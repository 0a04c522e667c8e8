namespace TALSALIN.Sale
{
	/// <summary>
	/// レポート識別クラス
	/// </summary>
	public class ReportIdClass
	{
		// XZトータルレポート種別
		public enum XZId{
			/// <summary>
			/// Values are the report kind codes; gaps such as 13, 16 and 18 are unused here, so
			/// explicit assignments must stay.
			/// </summary>
			FixTotal = 11,		// 固定長テキスト部月報集計レポート
			Dealing,			// 取引種別月報集計レポート
			Plu = 14,			// 商品別月報集計レポート
			Section,			// 部門別月報集計レポート
			Person = 17,		// 担当者別月報集計レポート
			Time = 19,			// 時間帯別月報集計レポート
			Month,				// 月報集計レポート
		}

		/// <summary>
		/// Program codes run on a separate numbering from XZId; FixTotal 11 maps to 1 and Section
		/// 15 to 5.
		/// </summary>
		public enum PgmId{
			FixTotal = 1,		// 固定長テキスト部月報集計レポート
			Dealing,			// 取引種別月報集計レポート
			Section = 5,		// 部門別月報集計レポート
			Person = 7,			// 担当者別月報集計レポート
		}

		// レポート数
		public const int REPORT_COUNT = 7;

		//	機　能　XZトータルレポート種別からPG識別コードに変換する
		//
		//	引　数　argXZId：XZトータルレポート種別
		//	戻り値　XZIdToPgmId：PG識別コード
		//
		//	備　考　レポートの種別数が多くなればそれに見合ったスイッチ分岐の記述を追加すること。
		//
		public int XZIdToPgmId(int argXZId)
		{
			// Plu, Time, Month and any unknown kind return -1, meaning no program code.
			int XZIdToPgmId = -1;

			switch (argXZId) {
				case (int)XZId.FixTotal:
					XZIdToPgmId = (int)PgmId.FixTotal;	// 固定長テキスト部月報集計レポート
					break;
				case (int)XZId.Dealing:
					XZIdToPgmId = (int)PgmId.Dealing;	// 取引種別月報集計レポート
					break;
				case (int)XZId.Section:
					XZIdToPgmId = (int)PgmId.Section;	// 部門別月報集計レポート
					break;
				case (int)XZId.Person:
					XZIdToPgmId = (int)PgmId.Person;	// 担当者別月報集計レポート
					break;
			}
			return XZIdToPgmId;
		}
	}
}
