/*
 * Reads STORE and ECR from the TARGET section of Store.ini in the given folder into the static
 * StrStore and StrTarget, and requires both to be non-empty. Every failure is rethrown as one
 * exception with the environment-file error message. Unlike the CVW reader, values are kept
 * exactly as read, with no trimming and no directory check.
 */
using System;
using System.IO;
using System.Text;

namespace TALSALIN.Sale.IniFile
{
	public class StoreIniClass : IniFileClass
	{
		const string FILENAME = "Store.ini";
		public const string SEC_TARGET = "TARGET";
		public const string KEY_STORE = "STORE";
		public const string KEY_ECR = "ECR";
		/// <summary>
		/// Static fields, so values from the most recently constructed instance are what every
		/// caller sees.
		/// </summary>
		public static string StrStore;
		public static string StrTarget;

        public StoreIniClass(string argStrCurrent)
        {
            //■"Store.ini"のINIファイルからの読み込み

            try
            {
                System.Text.StringBuilder buffer = new System.Text.StringBuilder(READSIZE);
                // ■Store.iniファイルからの設定
                GetPrivateProfileString(
                    SEC_TARGET,
                    KEY_STORE,
                    null,
                    buffer,
                    (uint)buffer.Capacity,
                    GetFullPath(argStrCurrent)
                );
                StrStore = buffer.ToString();
                if( StrStore.Length == 0 )
                {
                    throw new Exception();
                }

                // The second read uses a fresh buffer and resolves the path again, so the file's
                // existence is checked twice.
                System.Text.StringBuilder buf = new System.Text.StringBuilder(READSIZE);
                GetPrivateProfileString(
                    SEC_TARGET,
                    KEY_ECR,
                    null,
                    buf,
                    (uint)buf.Capacity,
                    GetFullPath(argStrCurrent)
                );
                StrTarget = buf.ToString();
                if( StrTarget.Length == 0 )
                {
                    throw new Exception();
                }


            }
            catch
            {
				throw new Exception( new MessageClass().GetMessage(0, (int)MessageClass.ErrNumber.EnvFileError) );
			}
		}

		/// <summary>
		/// Removes one trailing backslash and appends the file name, e.g. "C:\app\" gives
		/// "C:\app\Store.ini". An empty argPath makes Substring throw ArgumentOutOfRangeException;
		/// a null one, NullReferenceException.
		/// </summary>
		public string GetFullPath( string argPath )
		{
			string strFilePath = null;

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
