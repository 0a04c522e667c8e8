/*
 * Maps a report id to that report's list-item key array in CUtilIniClass.LISTITEM_XZ.KeyTbl. Only
 * ids 11, 12, 14, 15, 17, 19 and 20 are recognised; any other id, such as 13, returns null.
 */
namespace TALSALIN.Sale.IniFile
{
	public class ListItemClass
	{
		public string[] GetListItem( int argReportId )
		{
			string[] result = null;

			switch( argReportId )
			{
				// 11 固定合計
				case 11:
					result = CUtilIniClass.LISTITEM_XZ.KeyTbl.StrFixTotal;
					break;
				// 12 取引集計
				case 12:
					result = CUtilIniClass.LISTITEM_XZ.KeyTbl.StrDealing;
					break;
				// 14 商品集計
				case 14:
					result = CUtilIniClass.LISTITEM_XZ.KeyTbl.StrPlu;
					break;
				// 15 部門集計
				case 15:
					result = CUtilIniClass.LISTITEM_XZ.KeyTbl.StrSection;
					break;
				// 17 担当者集計
				case 17:
					result = CUtilIniClass.LISTITEM_XZ.KeyTbl.StrPerson;
					break;
				// 19 時間集計
				case 19:
					result = CUtilIniClass.LISTITEM_XZ.KeyTbl.StrTime;
					break;
				// 20 月間集計
				case 20:
					result = CUtilIniClass.LISTITEM_XZ.KeyTbl.StrMonth;
					break;
				default:
					break;
			}
			return result;
		}
	}
}
