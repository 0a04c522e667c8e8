/*
 * Holds shared string constants and nothing else. Report and daily file names each have a matching
 * _CL clear variant, except X and Z. A slash-prefixed group holds interface values, and NOTHING is
 * the value to use when there is no input.
 */
namespace TALSALIN.Sale
{
	/// <summary>
	/// IF共有情報クラス
	/// </summary>
	public class IFClass
	{
		// ******************************************************************
		// ファイル名
		// ******************************************************************
		// 個情XZトータル
		public const string X = "X";
		// 個情ZCL
		public const string Z = "Z";
		// デイリー情報ファイル
		public const string DAILY = "DAILY";
		// PT1レポートファイル
		public const string PT1 = "PT1";
		// PT2（レポートフォーマット）ファイル
		public const string PT2 = "PT2";
		// デイリー情報ファイル(クリア)
		public const string DAILY_CL = "DAILY_CL"; 
		// PT1レポートファイル(クリア)
		public const string PT1_CL = "PT1_CL";
		// PT2（レポートフォーマット）ファイル(クリア)
		public const string PT2_CL = "PT2_CL";

		// ********************************************************************
		// IFデータ：1
		// ********************************************************************
		public const string TALSALIN = "/TALSALIN";
		/// <summary>
		/// Like TALSALIN, these values keep a leading slash, unlike the bare file-name constants
		/// above, so any comparison against them must include that slash.
		/// </summary>
		public const string XZVIEWER = "/XZVIEWER";
		public const string ZVIEWER = "/ZVIEWER";

		// ********************************************************************
		// IFデータ：2
		// ********************************************************************
		// 入力データがない場合に使用
		public const string NOTHING = "Nothing";

	}
}
