/*
 * Reads the ROOT key of the DIRECTORY section from CVW.ini in the given folder into the static
 * StrRoot, removing one trailing backslash, and requires that directory to exist. Every failure,
 * including a missing file or an empty value, ends as one exception carrying the environment-file
 * error message.
 */
using System;
using System.IO;
using System.Text;

namespace TALSALIN.Sale.IniFile
{
	public class CvwIniClass : IniFileClass
	{
		const string FILENAME = "CVW.ini";
		public const string SEC_DIRECTORY = "DIRECTORY";
		public const string KEY_ROOT = "ROOT";
		public static string StrRoot;

		public CvwIniClass( string argStrCurrent )
		{
			//■"CVW.ini"のINIファイルからの読み込み

			try
			{
                System.Text.StringBuilder buffer = new System.Text.StringBuilder(READSIZE);
				// ■CVW.iniファイルからの位置決め設定
				GetPrivateProfileString(
					SEC_DIRECTORY,
					KEY_ROOT,
					null,
					buffer,
					(uint)buffer.Capacity,
					GetFullPath(argStrCurrent)
				);
				// PathTrim returns null for an empty read, so the Length check below would throw,
				// and the catch turns that into the same environment-file error.
				StrRoot = new PathClass().PathTrim( buffer.ToString() );
				if( StrRoot.Length == 0
					|| !Directory.Exists( StrRoot ) )
				{
					throw new Exception();
				}
			}
			catch
			{
				throw new Exception( new MessageClass().GetMessage(0, (int)MessageClass.ErrNumber.EnvFileError) );
			}
		}

		private string GetFullPath( string argPath )
		{
			string strFilePath = null;

			// An empty argPath makes Substring throw; because this runs inside the constructor's
			// try, that also ends as the environment-file error.
			if( argPath.Substring( argPath.Length-1, 1 ).Equals( "\\" ) )
			{
				argPath = argPath.Substring( 0, argPath.Length-1 );
			}
            strFilePath = string.Format("{0}\\{1}", argPath, FILENAME );

			if( !File.Exists( strFilePath ) )
			{
				throw new Exception( new MessageClass().GetMessage(0, (int)MessageClass.ErrNumber.EnvFileError) );
			}

            return strFilePath;
        }
    }
}
