/*
 * Translates between report ids and the report titles held in CUtilIniClass.TITLE_XZ.KeyTbl, and
 * lists every title in a fixed order. It uses the same seven ids as ListItemClass, so an id from
 * GetReportId can be passed to GetListItem.
 */
namespace TALSALIN.Sale.IniFile
{
	public class TitleClass
	{
		/// <summary>
		/// Returns null for any id outside the seven supported ones.
		/// </summary>
		public string GetReportName( int argReportId )
		{
			string result = null;
			switch( argReportId )
			{
				// 11 固定合計
				case 11:
					result = CUtilIniClass.TITLE_XZ.KeyTbl.StrFixTotal;
					break;
				// 12 取引集計
				case 12:
					result = CUtilIniClass.TITLE_XZ.KeyTbl.StrDealing;
					break;
				// 14 商品集計
				case 14:
					result = CUtilIniClass.TITLE_XZ.KeyTbl.StrPlu;
					break;
				// 15 部門集計
				case 15:
					result = CUtilIniClass.TITLE_XZ.KeyTbl.StrSection;
					break;
				// 17 担当者集計
				case 17:
					result = CUtilIniClass.TITLE_XZ.KeyTbl.StrPerson;
					break;
				// 19 時間集計
				case 19:
					result = CUtilIniClass.TITLE_XZ.KeyTbl.StrTime;
					break;
				// 20 月間集計
				case 20:
					result = CUtilIniClass.TITLE_XZ.KeyTbl.StrMonth;
					break;
				default:
					break;
			}
			return result;
		}

		/// <summary>
		/// CompareTo uses culture-sensitive comparison, and the first equal title wins: if StrPlu
		/// and StrSection were both "X", "X" gives 14. Returns -1 when nothing matches; a null
		/// argument throws NullReferenceException.
		/// </summary>
		public int GetReportId( string argStrReport )
		{
			int result = -1;

			if( argStrReport.CompareTo( CUtilIniClass.TITLE_XZ.KeyTbl.StrFixTotal ) == 0 )
			{
				result = 11;
			}
			else if( argStrReport.CompareTo( CUtilIniClass.TITLE_XZ.KeyTbl.StrDealing ) == 0 )
			{
				result = 12;
			}
			else if( argStrReport.CompareTo( CUtilIniClass.TITLE_XZ.KeyTbl.StrPlu ) == 0 )
			{
				result = 14;
			}
			else if( argStrReport.CompareTo( CUtilIniClass.TITLE_XZ.KeyTbl.StrSection ) == 0 )
			{
				result = 15;
			}
			else if( argStrReport.CompareTo( CUtilIniClass.TITLE_XZ.KeyTbl.StrPerson ) == 0 )
			{
				result = 17;
			}
			else if( argStrReport.CompareTo( CUtilIniClass.TITLE_XZ.KeyTbl.StrTime ) == 0 )
			{
				result = 19;
			}
			else if( argStrReport.CompareTo( CUtilIniClass.TITLE_XZ.KeyTbl.StrMonth ) == 0 )
			{
				result = 20;
			}

			return result;
		}

		public string[] GetReportNameList()
		{
            // The array length comes from ReportIdClass.REPORT_COUNT. Index i holds the title of
            // the i-th id in ascending order (0 for 11, 6 for 20). A count below 7 throws
            // IndexOutOfRangeException; a larger one leaves trailing nulls.
            string[] result = new string[ReportIdClass.REPORT_COUNT];
            result[0] = CUtilIniClass.TITLE_XZ.KeyTbl.StrFixTotal;
            result[1] = CUtilIniClass.TITLE_XZ.KeyTbl.StrDealing;
            result[2] = CUtilIniClass.TITLE_XZ.KeyTbl.StrPlu;
            result[3] = CUtilIniClass.TITLE_XZ.KeyTbl.StrSection;
            result[4] = CUtilIniClass.TITLE_XZ.KeyTbl.StrPerson;
            result[5] = CUtilIniClass.TITLE_XZ.KeyTbl.StrTime;
            result[6] = CUtilIniClass.TITLE_XZ.KeyTbl.StrMonth;

			return result;
		}
	}
}
