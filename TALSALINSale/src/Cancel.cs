using System;

namespace TALSALIN.Sale
{
	/// <summary>
	/// レジスタ通信 キャンセルクラス
	/// </summary>
	public class Cancel : Exception
	{
		/// <summary>
		/// Thrown only to signal a user cancel during register communication; it carries no
		/// message.
		/// </summary>
		public Cancel() {}
	}
}
