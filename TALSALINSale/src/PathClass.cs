/*
 * Holds two static directory paths shared by the program and builds them from the INI files.
 * SetRootDir reads the root from CVW.ini and the store and ECR folder names from Store.ini, then
 * joins them. PathTrim removes a single trailing backslash. Both properties stay null until
 * SetRootDir assigns them.
 */
using System;
using System.IO;
using TALSALIN.Sale.IniFile;	// for .Net 2002-11-1 add

namespace TALSALIN.Sale
{
    public class PathClass
    {
        // TALSALIN
		private static string StrRootDir_TALSALIN;
		public static string RootDir_TALSALIN
		{
			get
			{
				return StrRootDir_TALSALIN;
			}
			set
			{
				StrRootDir_TALSALIN = value;
			}
		}

        // TALSALIN\STR_001\ECR_001
		private static string StrRootDir;
		public static string RootDir
		{
			get
			{
				return StrRootDir;
			}
			set
			{
				StrRootDir = value;
			}
		}


        /// <summary>
        /// パストリム
        /// </summary>
        /// <param name="argStrPath"></param>
        /// <returns></returns>
        public String PathTrim(String argStrPath)
        {
            string strResult = null;


            // Null or empty input returns null, not an empty string, and only one backslash is
            // removed: "C:\a\\" becomes "C:\a\".
            if (argStrPath != null && argStrPath.Length != 0)
            {
                if (argStrPath.Substring(argStrPath.Length - 1, 1).Equals("\\"))
                {
                    strResult = argStrPath.Substring(0, argStrPath.Length - 1);
                }
                else
                {
                    strResult = argStrPath;
                }
            }

            return strResult;
        }

        /// <summary>
        /// ルートディレクトリ設定
        /// </summary>
        /// <param name="argStrCurrent"></param>
        public void SetRootDir(String argStrCurrent)
        {
            try
            {
                //■ルートパス
                CvwIniClass cvwIni = new CvwIniClass(argStrCurrent);
                string strRoot = CvwIniClass.StrRoot;

                StoreIniClass storeIni = new StoreIniClass(argStrCurrent);
                string store = StoreIniClass.StrStore;
                string target = StoreIniClass.StrTarget;
                
                // for .Net 2002-11-1 add
                StrRootDir_TALSALIN = strRoot;
                // E.g. root "D:\TALSALIN", store "STR_001" and target "ECR_001" give
                // "D:\TALSALIN\STR_001\ECR_001".
                StrRootDir = string.Format("{0}\\{1}\\{2}",strRoot, store, target);
                if (!Directory.Exists(StrRootDir_TALSALIN))
                {
                    throw new Exception();
                }
                if( !Directory.Exists( StrRootDir ) )
                {
                    throw new Exception();
                }
            }
            catch
            {


                // Any failure, including those from both INI readers, is replaced by this one
                // message, and the original exception is discarded.
                throw new Exception(new MessageClass().GetMessage(0, (int)MessageClass.ErrNumber.EnvFileError) );
            }
        }
    }
}
