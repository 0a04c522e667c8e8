/*
 * Reads C_UTIL.ini, the display settings file, into static tables that the report lookup classes
 * read later. Initialize builds the file path from a folder, checks that the file exists, and then
 * runs five section readers in a fixed order: XZ, HEADER_XZ, TITLE_XZ, LISTITEM_XZ and
 * XLSBUTTON_XZ. Each reader fills the static KeyTbl struct of its own nested class from one
 * section, using the GetPrivateProfileString declared on IniFileClass. Every reader depends on the
 * static StrFilePath, so Initialize must run before any table is used. TitleClass and
 * ListItemClass then map report numbers 11 to 20 onto the TITLE_XZ and LISTITEM_XZ tables. The
 * other nested classes only hold section and key names, and Initialize reads none of them.
 */
using System;
using System.IO;
using System.Text;

namespace TALSALIN.Sale.IniFile
{
	/// <summary>
	/// Loads all display settings from C_UTIL.ini into static key tables shared by every instance.
	/// </summary>
	public class CUtilIniClass : IniFileClass
	{
        /// <summary>
        /// Only this name is tried, and only in the folder given to Initialize.
        /// </summary>
        const string FILENAME = "C_UTIL.ini";
        public const string SEC_DIRECTORY = "DIRECTORY";
		public const string KEY_ROOT = "ROOT";
		/// <summary>
		/// Stays null until Initialize builds it, and every Read_ method passes it as the file
		/// name.
		/// </summary>
		private static string StrFilePath;
		/// <summary>
		/// This property is read-only, and only Initialize changes the value behind it.
		/// </summary>
		public static string FilePath
		{
			get
			{
				return StrFilePath;
			}
		}
		
        /// <summary>
        ///INIファイルから読み込みファイル設定 
        /// </summary>
        /// <param name="argPath"></param>
        public void Initialize(string argPath)
        {
			// Throws on an empty path, since Substring gets a negative start index.
			if( argPath.Substring( argPath.Length-1, 1 ).Equals( "\\" ) )
			{
				// Only one trailing backslash is removed. For example, "folder\" becomes "folder",
				// and the path built next is "folder\C_UTIL.ini" with no doubled separator.
				argPath = argPath.Substring( 0, argPath.Length-1 );
			}
            // Stored in a static field, so every section reader below uses the path from the last
            // Initialize call.
            StrFilePath = string.Format("{0}\\{1}", argPath, FILENAME );
            
            // The file is checked only here, and the section readers below do not check it again.
            if (!File.Exists(StrFilePath))
            {
                // Fails before any section is read, so the static tables keep their earlier values
                // when the file is missing.
                throw new Exception( new MessageClass().GetMessage(0, (int)MessageClass.ErrNumber.EnvFileError) );
            }

            // I 位置決め設定
            new XZ().Read_XZ();
            // II ヘッダメッセージ設定
            new HEADER_XZ().Read_HEADER_XZ();
            // III タイトル設定
            new TITLE_XZ().Read_TITLE_XZ();
			// IV 項目設定
			new LISTITEM_XZ().Read_LISTITEM_XZ();
			// V ボタン設定
			new XLSBUTTON_XZ().Read_XLSBUTTON_XZ();
		}

        /// <summary>
		/// 固定合計の非表示設定
		/// </summary>
		public class FIXTTL_DISP
        {
            public const string SEC_FIXTTL_DISP = "FIXTTL_DISP";

			public const string VIEW_OFF = "OFF";
		}
		/// <summary>
		/// 定期付集計ダイアログ
		/// </summary>
		public class BATCH_XZ
        {
			public const string SEC_BATCH_XZ = "BATCH_XZ";

			/// <summary>
			/// The three report kinds, DAILY, PT1 and PT2, each come in an X and a Z key.
			/// </summary>
			public const string KEY_DAILY_X = "DAILY_X";
			public const string KEY_PT1_X = "PT1_X";
			public const string KEY_PT2_X = "PT2_X";
			public const string KEY_DAILY_Z = "DAILY_Z";
			public const string KEY_PT1_Z = "PT1_Z";
			public const string KEY_PT2_Z = "PT2_Z";
        }
        /// <summary>
		/// 集計コード
		/// </summary>
		public class XZ_CODE
        {
			public const string SEC_XZ_CODE = "XZ_CODE";
			
			/// <summary>
			/// XZ and FUNCTION_XZ inherit these names, so Read_XZ reaches KEY_DAILY, KEY_PT1 and
			/// KEY_PT2 through its base class.
			/// </summary>
			public const string KEY_DAILY = "DAILY";
			public const string KEY_PT1 = "PT1";
			public const string KEY_PT2 = "PT2";
			/// <summary>
			/// Read_XZ does not read the three _CL keys.
			/// </summary>
			public const string KEY_DAILY_CL = "DAILY_CL";
			public const string KEY_PT1_CL = "PT1_CL";
			public const string KEY_PT2_CL = "PT2_CL";
		}
		/// <summary>
		/// 固定合計の合計項目設定
		/// </summary>
		public class FIXTTL_ADDITEM
        {
			public const string SEC_FIXTTL_ADDITEM = "FIXTTL_ADDITEM";
        }
		/// <summary>
		/// グラフ
		/// </summary>
		public class XZ_GRAPH
        {
			public const string SEC_XZ_GRAPH = "XZ_GRAPH";
        }
		/// <summary>
		/// ファンクション位置決め
		/// </summary>
		public class FUNCTION_XZ : XZ_CODE
        {
			/// <summary>
			/// Only the section name and the inherited key names are declared here, and no read
			/// method exists for this section.
			/// </summary>
			public const string SEC_FUNCTION_XZ = "FUNCTION_XZ";
		}


		/// <summary>
		/// I Ｘ、Ｚ位置決め
		/// </summary>
		public class XZ : XZ_CODE
        {
			/// <summary>
			/// Inherits from XZ_CODE, not from IniFileClass, and gets only key name constants from
			/// it.
			/// </summary>
			public const string SEC_XZ = "XZ";
			public const string KEY_X = "X";
			public const string KEY_Z = "Z";

			/// <summary>
			/// Values of missing keys come back as empty strings, not null, because the buffer
			/// holds whatever the API wrote.
			/// </summary>
			public struct KEYTABLE
			{
                public String StrX;
                public String StrZ;
                public String StrDaily;
				public String StrPT1;
				public String StrPT2;
			}
            /// <summary>
            /// Shared by every instance and replaced field by field on each Initialize, so a reader
            /// that holds a copy of the struct keeps the old values.
            /// </summary>
            public static KEYTABLE KeyTbl;

			/// <summary>
			/// Calls GetPrivateProfileString and uses READSIZE through the enclosing CUtilIniClass,
			/// which inherits both from IniFileClass. It fills StrX and StrZ from this class's keys
			/// and the other three fields from the XZ_CODE keys.
			/// </summary>
			public void Read_XZ()
			{
                // Each value is capped by the 1024-character buffer size, and longer values come
                // back cut off.
                System.Text.StringBuilder buffer = new System.Text.StringBuilder(READSIZE);

				// One buffer is reused; each call overwrites it, so the value must be copied out
				// with ToString before the next read.
				GetPrivateProfileString(SEC_XZ, KEY_X, null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrX = buffer.ToString();
                GetPrivateProfileString(SEC_XZ, KEY_Z, null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrZ = buffer.ToString();
                GetPrivateProfileString(SEC_XZ, KEY_DAILY, null, buffer, (uint)buffer.Capacity, StrFilePath );
                KeyTbl.StrDaily = buffer.ToString();
                GetPrivateProfileString(SEC_XZ, KEY_PT1, null, buffer, (uint)buffer.Capacity, StrFilePath );
                KeyTbl.StrPT1 = buffer.ToString();
                GetPrivateProfileString(SEC_XZ, KEY_PT2, null, buffer, (uint)buffer.Capacity, StrFilePath );
                KeyTbl.StrPT2 = buffer.ToString();
			}
		}

		/// <summary>
		/// III タイトル設定
		/// </summary>
		public class TITLE_XZ
        {
			public const string SEC_TITLE_XZ = "TITLE_XZ";

			/// <summary>
			/// Fields follow report numbers 11, 12, 14, 15, 17, 19 and 20, which are used as key
			/// names in the TITLE_XZ section.
			/// </summary>
			public struct KEYTABLE
			{
                public String StrFixTotal;
                public String StrDealing;
                public String StrPlu;
                public String StrSection;
                public String StrPerson;
                public String StrTime;
                public String StrMonth;
			}
			/// <summary>
			/// TitleClass reads these fields to turn a report number into a title and a title back
			/// into a number.
			/// </summary>
			public static KEYTABLE KeyTbl;

			/// <summary>
			/// Reads the seven titles in report number order, 11, 12, 14, 15, 17, 19 and 20, which
			/// is the same order TitleClass.GetReportNameList uses for its array indexes.
			/// </summary>
			public void Read_TITLE_XZ()
			{
                System.Text.StringBuilder buffer = new System.Text.StringBuilder(READSIZE);

				// Key names are the report numbers as text, for example 11 becomes key "11".
				GetPrivateProfileString(SEC_TITLE_XZ, System.Convert.ToString(11), null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrFixTotal = buffer.ToString();
				GetPrivateProfileString(SEC_TITLE_XZ, System.Convert.ToString(12), null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrDealing = buffer.ToString();
				GetPrivateProfileString(SEC_TITLE_XZ, System.Convert.ToString(14), null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrPlu = buffer.ToString();
				GetPrivateProfileString(SEC_TITLE_XZ, System.Convert.ToString(15), null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrSection = buffer.ToString();
				GetPrivateProfileString(SEC_TITLE_XZ, System.Convert.ToString(17), null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrPerson = buffer.ToString();
				GetPrivateProfileString(SEC_TITLE_XZ, System.Convert.ToString(19), null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrTime = buffer.ToString();
				GetPrivateProfileString(SEC_TITLE_XZ, System.Convert.ToString(20), null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrMonth = buffer.ToString();
			}
		}



		/// <summary>
		/// V ボタン設定
		/// </summary>
		public class XLSBUTTON_XZ
        {
			/// <summary>
			/// Holds the button labels, read from four keys in this section.
			/// </summary>
			public const string SEC_XLSBUTTON_XZ = "XLSBUTTON_XZ";

			public const string KEY_PRINT = "PRINT";
			public const string KEY_GRAPH = "GRAPH";
			public const string KEY_CLOSE = "CLOSE";
			public const string KEY_BACK = "BACK";

			public struct KEYTABLE
			{
                public String StrPrint;
                public String StrGraph;
                public String StrClose;
                public String StrBack;
			}
			public static KEYTABLE KeyTbl;

			/// <summary>
			/// Reads the four keys in the order print, graph, close and back, each into its
			/// matching field.
			/// </summary>
			public void Read_XLSBUTTON_XZ()
			{
                System.Text.StringBuilder buffer = new System.Text.StringBuilder(READSIZE);

				GetPrivateProfileString(SEC_XLSBUTTON_XZ, KEY_PRINT, null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrPrint = buffer.ToString();
				GetPrivateProfileString(SEC_XLSBUTTON_XZ, KEY_GRAPH, null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrGraph = buffer.ToString();
				GetPrivateProfileString(SEC_XLSBUTTON_XZ, KEY_CLOSE, null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrClose = buffer.ToString();
				GetPrivateProfileString(SEC_XLSBUTTON_XZ, KEY_BACK, null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrBack = buffer.ToString();
			}
		}

		/// <summary>
		/// ダイアログ
		/// </summary>
		public class DIALOG
        {
            /// <summary>
            /// The three dialog sections share the key names below, and no read method in this
            /// class fills them.
            /// </summary>
            public const string SEC_DIALOG_XZVIEWER = "DIALOG_XZVIEWER";
            public const string SEC_DIALOG_XZSETUP = "DIALOG_XZSETUP";
            public const string SEC_DIALOG_ZVIEWER = "DIALOG_ZVIEWER";

			public const string KEY_TITLE		        = "TITLE";
			public const string KEY_TITLE_X		        = "TITLE_X";
			public const string KEY_TITLE_Z		        = "TITLE_Z";
			public const string KEY_BUTTON_HELP	        = "BUTTON_HELP";
			public const string KEY_BUTTON_SET	        = "BUTTON_SET";
			public const string KEY_BUTTON_EXE	        = "BUTTON_EXE";
			public const string KEY_BUTTON_CANCEL       = "BUTTON_CANCEL";
			public const string KEY_BUTTON_BACK	        = "BUTTON_BACK";
			public const string KEY_BUTTON_VIEW	        = "BUTTON_VIEW";
			public const string KEY_GRPBOX_DAILYPT      = "GRPBOX_DAILYPT";
			public const string KEY_TEXT_REPORTLIST     = "TEXT_REPORTLIST";
			public const string KEY_TEXT_FIXTTL_DISP    = "TEXT_FIXTTL_DISP";
			public const string KEY_TEXT_YEAR           = "TEXT_YEAR";
			public const string KEY_TEXT_MONTH          = "TEXT_MONTH";
			public const string KEY_TEXT_DAY            = "TEXT_DAY";

			/// <summary>
			/// These two keys are declared like the others, and no code shown here reads them.
			/// </summary>
			public const string KEY_TAB_BATCH_XZ    	 = "TAB_BATCH_XZ";	// for .Net
			public const string KEY_TAB_FIXTTL_DISP		 = "TAB_FIXTTL_DISP";	// for .Net
		}

		/// <summary>
		/// II ヘッダメッセージ表示設定
		/// </summary>
		public class HEADER_XZ
        {
			/// <summary>
			/// Holds the header text for the title, the year, month and day labels, and the count.
			/// </summary>
			public const string SEC_HEADER_XZ = "HEADER_XZ";

			public const string KEY_TITLE = "TITLE";
			public const string KEY_YEAR = "YEAR";
			public const string KEY_MONTH = "MONTH";
			public const string KEY_DAY = "DAY";
			public const string KEY_COUNT = "COUNT";

			public struct KEYTABLE
			{
                public String StrTitle;
				public String StrYear;
				public String StrMonth;
				public String StrDay;
                public String StrCount;
			}
			public static KEYTABLE KeyTbl;

			/// <summary>
			/// Reads five keys from the HEADER_XZ section, reusing one buffer and copying each
			/// value out before the next read.
			/// </summary>
			public void Read_HEADER_XZ()
			{
				System.Text.StringBuilder buffer = new System.Text.StringBuilder(READSIZE);

				GetPrivateProfileString(SEC_HEADER_XZ, KEY_TITLE, null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrTitle = buffer.ToString();
				GetPrivateProfileString(SEC_HEADER_XZ, KEY_YEAR, null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrYear = buffer.ToString();
				GetPrivateProfileString(SEC_HEADER_XZ, KEY_MONTH, null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrMonth = buffer.ToString();
				GetPrivateProfileString(SEC_HEADER_XZ, KEY_DAY, null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrDay = buffer.ToString();
				GetPrivateProfileString(SEC_HEADER_XZ, KEY_COUNT, null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrCount = buffer.ToString();
			}
		}

		/// <summary>
		/// IV 項目設定
		/// </summary>
		public class LISTITEM_XZ
        {
			/// <summary>
			/// Holds one comma-separated column list per report number, plus a single TOTAL string.
			/// </summary>
			public const string SEC_LISTITEM_XZ = "LISTITEM_XZ";	// 項目設定
			public const string KEY_TOTAL = "TOTAL";				// 総合計

			/// <summary>
			/// Each array is one comma-separated line of column names keyed by report number;
			/// StrTotal is a plain string.
			/// </summary>
			public struct KEYTABLE
			{
                public String[] StrFixTotal;
				public String[] StrDealing;
				public String[] StrPlu;
				public String[] StrSection;
				public String[] StrPerson;
				public String[] StrTime;
				public String[] StrMonth;
                public String StrTotal;
			}
			/// <summary>
			/// ListItemClass.GetListItem returns these arrays directly, so all callers share the
			/// same array objects.
			/// </summary>
			public static KEYTABLE KeyTbl;

			/// <summary>
			/// Reads keys 11 to 20 in the same order as Read_TITLE_XZ and splits each value on
			/// commas. Split keeps empty entries and does not trim spaces, so "A, B,,C" gives "A",
			/// " B", "" and "C".
			/// </summary>
			public void Read_LISTITEM_XZ()
			{
				System.Text.StringBuilder buffer = new System.Text.StringBuilder(READSIZE);

				GetPrivateProfileString(SEC_LISTITEM_XZ, System.Convert.ToString(11), null, buffer, (uint)buffer.Capacity, StrFilePath );
				// An empty or missing value yields an array with one empty string, not an empty
				// array.
				KeyTbl.StrFixTotal = buffer.ToString().Split( new char[]{','} );
				GetPrivateProfileString(SEC_LISTITEM_XZ, System.Convert.ToString(12), null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrDealing = buffer.ToString().Split( new char[]{','} );
				GetPrivateProfileString(SEC_LISTITEM_XZ, System.Convert.ToString(14), null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrPlu = buffer.ToString().Split( new char[]{','} );
				GetPrivateProfileString(SEC_LISTITEM_XZ, System.Convert.ToString(15), null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrSection = buffer.ToString().Split( new char[]{','} );
				GetPrivateProfileString(SEC_LISTITEM_XZ, System.Convert.ToString(17), null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrPerson = buffer.ToString().Split( new char[]{','} );
				GetPrivateProfileString(SEC_LISTITEM_XZ, System.Convert.ToString(19), null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrTime = buffer.ToString().Split( new char[]{','} );
				GetPrivateProfileString(SEC_LISTITEM_XZ, System.Convert.ToString(20), null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrMonth = buffer.ToString().Split( new char[]{','} );
				// TOTAL is stored whole, because unlike the report keys it is not split on commas.
				GetPrivateProfileString(SEC_LISTITEM_XZ, KEY_TOTAL, null, buffer, (uint)buffer.Capacity, StrFilePath );
				KeyTbl.StrTotal = buffer.ToString();
			}
		}
	}
}
