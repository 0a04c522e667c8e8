/*
 * Loads six integer codes from the XZ_CODE section of the file at CUtilIniClass.FilePath into a
 * static table, then maps between those key names and codes in both directions. Initialize must
 * run before GetId or GetString; until then every code is zero. The table is static, so all
 * instances share one copy and the last Initialize wins.
 */
namespace TALSALIN.Sale.IniFile
{
	public class DailyPTClass : IFClass
	{
		public struct DAILY_PT_CODE_TABLE
		{
            public int Daily;
            public int Pt1;
            public int Pt2;
            public int Daily_Cl;
            public int Pt1_Cl;
            public int Pt2_Cl;
		}
		public static DAILY_PT_CODE_TABLE DailyPtCdTbl;

		public void Initialize()
		{
            // One buffer is reused for all six reads, and each call overwrites it. A missing key
            // leaves it empty, so Convert.ToInt32 throws FormatException, which Initialize does
            // not catch.
            System.Text.StringBuilder buffer = new System.Text.StringBuilder(IniFileClass.READSIZE);
			IniFileClass.GetPrivateProfileString( "XZ_CODE", "DAILY", null, buffer, (uint)buffer.Capacity, CUtilIniClass.FilePath );
			DailyPtCdTbl.Daily = System.Convert.ToInt32( buffer.ToString() );

			IniFileClass.GetPrivateProfileString( "XZ_CODE", "PT1", null, buffer, (uint)buffer.Capacity, CUtilIniClass.FilePath );
			DailyPtCdTbl.Pt1 = System.Convert.ToInt32( buffer.ToString() );

			IniFileClass.GetPrivateProfileString( "XZ_CODE", "PT2", null, buffer, (uint)buffer.Capacity, CUtilIniClass.FilePath );
			DailyPtCdTbl.Pt2 = System.Convert.ToInt32( buffer.ToString() );

			IniFileClass.GetPrivateProfileString( "XZ_CODE", "DAILY_CL", null, buffer, (uint)buffer.Capacity, CUtilIniClass.FilePath );
			DailyPtCdTbl.Daily_Cl = System.Convert.ToInt32( buffer.ToString() );

			IniFileClass.GetPrivateProfileString( "XZ_CODE", "PT1_CL", null, buffer, (uint)buffer.Capacity, CUtilIniClass.FilePath );
			DailyPtCdTbl.Pt1_Cl = System.Convert.ToInt32( buffer.ToString() );

			IniFileClass.GetPrivateProfileString( "XZ_CODE", "PT2_CL", null, buffer, (uint)buffer.Capacity, CUtilIniClass.FilePath );
			DailyPtCdTbl.Pt2_Cl = System.Convert.ToInt32( buffer.ToString() );
		}

		/// <summary>
		/// Matching is exact and case-sensitive; any name other than the six keys gives -1.
		/// </summary>
		public int GetId( string argStr )
		{
			int result = -1;
			switch( argStr )
			{
				case "DAILY":
					result = DailyPtCdTbl.Daily;
					break;
				case "PT1":
					result = DailyPtCdTbl.Pt1;
					break;
				case "PT2":
					result = DailyPtCdTbl.Pt2;
					break;
				case "DAILY_CL":
					result = DailyPtCdTbl.Daily_Cl;
					break;
				case "PT1_CL":
					result = DailyPtCdTbl.Pt1_Cl;
					break;
				case "PT2_CL":
					result = DailyPtCdTbl.Pt2_Cl;
					break;
				default:
					break;
			}
			return result;
		}

		/// <summary>
		/// Codes are tested in the listed order, so if two share a value the first name wins: with
		/// Daily and Pt1 both 3, GetString(3) returns "DAILY". Returns null when no code matches.
		/// </summary>
		public string GetString( int argId )
		{
			string result = null;

			if( argId == DailyPtCdTbl.Daily )
			{
				result = "DAILY";
			}
			else if( argId == DailyPtCdTbl.Pt1 )
			{
				result = "PT1";
			}
			else if( argId == DailyPtCdTbl.Pt2 )
			{
				result = "PT2";
			}
			else if( argId == DailyPtCdTbl.Daily_Cl )
			{
				result = "DAILY_CL";
			}
			else if( argId == DailyPtCdTbl.Pt1_Cl )
			{
				result = "PT1_CL";
			}
			else if( argId == DailyPtCdTbl.Pt2_Cl )
			{
				result = "PT2_CL";
			}

			return result;
		}
	}
}
