/*
 * Declares P/Invoke bindings to the Windows kernel32 INI (private profile) functions and adds a
 * helper that reads a value as raw bytes and splits it on NUL characters. The INI reader classes
 * derive from this class or call its static members directly, sizing their buffers with READSIZE.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace TALSALIN.Sale.IniFile
{
    public class IniFileClass
    {
        /// <summary>
        /// Capacity of every StringBuilder and byte buffer passed to the profile functions; the API
        /// truncates longer values to fit.
        /// </summary>
        public const int READSIZE = 1024;

        /// <summary>
        /// Iniファイルの値を文字列で読み込む
        /// </summary>
        [DllImport("KERNEL32.DLL")]
        public static extern UInt32 GetPrivateProfileString(String argStrAppName, string argStrKeyName, String argStrDefault, StringBuilder argStrReturnedString, UInt32 argSize, string argStrFileName);

        /// <summary>
        /// GetPrivateProfileStringByByteArray
        /// </summary>
        [DllImport("KERNEL32.DLL", EntryPoint = "GetPrivateProfileStringA")]
        public static extern UInt32 GetPrivateProfileStringByByteArray(String argStrAppName, string argStrKeyName, String argStrDefault, byte[] argReturnedString, UInt32 argSize, string argStrFileName);

        /// <summary>
        /// 読み込んだIniファイルの値を、数値で返す
        /// </summary>
        [DllImport("KERNEL32.DLL")]
        public static extern UInt32 GetPrivateProfileInt(String argStrAppName, string argStrKeyName, Int32 argDefault, string argStrFileName);

        [DllImport("KERNEL32.DLL")]
        public static extern UInt32 WritePrivateProfileString(String argStrAppName, string argStrKeyName, string argStrSetValue, string argStrFileName);

        /// <summary>
        /// ファイルを指定ファイルを文字列で取得
        /// </summary>
        public static String[] GetPrivateProfileStringByByteArray(String argStrAppName, string argStrKeyName, string argStrFileName)
        {
            // Returns null on any failure rather than throwing, because the catch below replaces
            // every exception with null.
            String[] result = null;
            try
            {
                String[] strElementList = null;
                byte[] bufs = new byte[READSIZE];

                // With a null key the API fills the buffer with all key names in the section, each
                // ending in NUL, which is why the text is split on '\0'. The return value is the
                // number of characters copied.
                UInt32 size = GetPrivateProfileStringByByteArray(argStrAppName, argStrKeyName, null, bufs, (UInt32)(bufs.Length), argStrFileName);
                // Zero means nothing was copied, for example when the file, section or key is
                // missing or the value is empty.
                if (size == 0)
                {
                    throw new Exception();
                }

                // 配列化
                String s = Encoding.Default.GetString(bufs, 0, (int)size - 1);
                // Bytes are decoded with the system default ANSI code page, which matches the ANSI
                // entry point GetPrivateProfileStringA.
                strElementList = s.Split(new char[] { '\0' });
                if (strElementList == null || strElementList.Length == 0)
                {
                    throw new Exception();
                }
                result = strElementList;
            }
            catch
            {
                result = null;
            }
            return result;
        }
    }
}
