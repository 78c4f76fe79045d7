/*
 * Wraps ANSI registry calls from advapi32 for keys under HKEY_LOCAL_MACHINE: reading one string
 * value, writing one REG_SZ value and deleting a key. The read and write methods open or create
 * the subkey with RegCreateKeyEx, which replaces the root handle held in hKey with the opened
 * key's handle. They then query or set the value and close that handle. Results come back as
 * strings or booleans rather than exceptions, and RegReadDat uses sentinel strings for special
 * cases.
 */
using System;
using Microsoft.VisualBasic;
using System.Runtime.InteropServices;

namespace HSDRevoke
{
    internal sealed class mReg
    {
        /// <summary>
        /// These are the predefined root handles. unchecked lets 0x80000000 and the values above
        /// it, which exceed int, keep their bit pattern as negative ints for the int hKey
        /// parameters.
        /// </summary>
        private const int HKEY_CLASSES_ROOT = unchecked((int)0x80000000);
        private const int HKEY_CURRENT_USER = unchecked((int)0x80000001);
        private const int HKEY_LOCAL_MACHINE = unchecked((int)0x80000002);
        private const int HKEY_USERS = unchecked((int)0x80000003);
        /// <summary>
        /// Access masks passed as samDesired. RegReadDat asks only for KEY_QUERY_VALUE, while
        /// RegWriteDat asks for KEY_ALL_ACCESS.
        /// </summary>
        private const short KEY_QUERY_VALUE = 1;
        private const short KEY_SET_VALUE = 2;
        private const short KEY_CREATE_SUB_KEY = 4;
        private const short KEY_ENUMERATE_SUB_KEYS = 8;
        private const short KEY_NOTIFY = 16;
        private const short KEY_CREATE_LINK = 32;
        private const short KEY_ALL_ACCESS = 63;
        /// <summary>
        /// Option flags, creation dispositions, status codes and value types of the registry API.
        /// ERROR_SUCCESS and REG_CREATED_NEW_KEY are the only ones the methods test.
        /// </summary>
        private const short REG_OPTION_NON_VOLATILE = 0;
        private const short REG_OPTION_VOLATILE = 1;
        private const short REG_CREATED_NEW_KEY = 1;
        private const short REG_OPENED_EXISTING_KEY = 2;
        private const int STANDARD_RIGHTS_ALL = 0x1F0000;
        private const short SPECIFIC_RIGHTS_ALL = -1;
        private const short ERROR_SUCCESS = 0;
        private const short ERROR_ACCESS_DENIED = 5;
        private const short ERROR_NO_MORE_ITEMS = 259;
        private const short REG_NONE = 0;
        private const short REG_SZ = 1;
        private const short REG_EXPAND_SZ = 2;
        private const short REG_BINARY = 3;
        private const short REG_DWORD = 4;
        private const short REG_DWORD_LITTLE_ENDIAN = 4;
        private const short REG_DWORD_BIG_ENDIAN = 5;
        private const short REG_LINK = 6;
        private const short REG_MULTI_SZ = 7;
        private const short REG_RESOURCE_LIST = 8;
        private const short REG_FULL_RESOURCE_DESCRIPTOR = 9;
        private const short REG_RESOURCE_REQUIREMENTS_LIST = 10;
        /// <summary>
        /// These are the ANSI entry points. VBByRefStr passes each string by reference so the API
        /// can write into it, which is how RegQueryValueEx fills the valTxt buffer.
        /// </summary>
        [DllImport("advapi32", EntryPoint = "RegOpenKeyExA", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
        static private extern int RegOpenKeyEx(int hKey, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpSubKey, int ulOptions, int samDesired, ref int phkResult);
        [DllImport("advapi32", EntryPoint = "RegSetValueExA", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
        static private extern int RegSetValueEx(int hKey, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpValueName, int Reserved, int dwType, [MarshalAs(UnmanagedType.VBByRefStr)] ref string szData, int cbData);
        [DllImport("advapi32", EntryPoint = "RegCloseKey", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
        static private extern int RegCloseKey(int hKey);
        [DllImport("advapi32", EntryPoint = "RegQueryValueExA", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
        static private extern int RegQueryValueEx(int hKey, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpValueName, int lpReserved, ref int lpType, [MarshalAs(UnmanagedType.VBByRefStr)] ref string szData, ref int lpcbData);
        [DllImport("advapi32", EntryPoint = "RegCreateKeyExA", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
        static private extern int RegCreateKeyEx(int hKey, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpSubKey, int Reserved, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpClass, int dwOptions, int samDesired, ref SECURITY_ATTRIBUTES lpSecurityAttributes, ref int phkResult, ref int lpdwDisposition);
        [DllImport("advapi32.dll", EntryPoint = "RegEnumKeyExA", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
        static private extern int RegEnumKeyEx(int hKey, int dwIndex, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpName, ref int lpcbName, int lpReserved, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpClass, ref int lpcbClass, ref FILETIME lpftLastWriteTime);
        [DllImport("advapi32.dll", EntryPoint = "RegEnumValueA", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
        static private extern int RegEnumValue(int hKey, int dwIndex, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpValueName, ref int lpcbValueName, int lpReserved, ref int lpType, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpData, ref int lpcbData);
        [DllImport("advapi32.dll", EntryPoint = "RegDeleteKeyA", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
        static private extern int RegDeleteKey(int hKey, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpSubKey);
        [DllImport("advapi32.dll", EntryPoint = "RegDeleteValueA", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)] static private extern int RegDeleteValue(int hKey, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpValueName);

        /// <summary>
        /// Passed by reference to RegCreateKeyEx; both callers pass default.
        /// </summary>
        public struct SECURITY_ATTRIBUTES
        {
            public int nLength;
            public int lpSecurityDescriptor;
            public bool bInheritHandle;
        }

        /// <summary>
        /// Header layout of an access control list: revision, reserved fields, total size and entry
        /// count.
        /// </summary>
        public struct ACL
        {
            public byte AclRevision;
            public byte Sbz1;
            public short AclSize;
            public short AceCount;
            public short Sbz2;
        }

        /// <summary>
        /// A 64-bit time split into low and high 32-bit halves, as RegEnumKeyEx reports a key's
        /// last write time.
        /// </summary>
        public struct FILETIME
        {
            public int dwLowDateTime;
            public int dwHighDateTime;
        }

        /// <summary>
        /// Returns an empty string when the key cannot be opened or the query fails, and
        /// "setRegEntries" when the key did not exist and was just created. It returns
        /// "closeRegErr" when closing fails, which overrides any value read. valName is trimmed in
        /// place.
        /// </summary>
        public static string RegReadDat(ref string regSK, ref string valName)
        {
            string valTxt;
            int dwType = 0;
            int rc;
            int dwcbData;
            int RetVal;
            int dwDisp = 0;
            string sValue;
            int hKey = HKEY_LOCAL_MACHINE;
            SECURITY_ATTRIBUTES SA = default;
            string tmpVal = regSK;
            string lpClass = "";
            valName = Strings.Trim(valName);
            sValue = "";

            // This 255-space buffer is what the API writes into. dwcbData tells it the capacity
            // and comes back holding the byte count written.
            valTxt = Strings.Space(255);
            dwcbData = Strings.Len(valTxt);

            // On success, hKey is overwritten with the opened key's handle. RetVal is -1 on
            // success and 0 on failure.
            RetVal = -((RegCreateKeyEx(hKey, ref tmpVal, 0, ref lpClass, 0, KEY_QUERY_VALUE, ref SA, ref hKey, ref dwDisp) == ERROR_SUCCESS) ? 1 : 0);
            if (RetVal == 0)
                return sValue;
            // A newly created key cannot hold the value yet, so the sentinel is returned without
            // querying.
            if (dwDisp == REG_CREATED_NEW_KEY)
            {
                sValue = "setRegEntries";
            }
            else
            {
                // The value is used only when the query succeeds; otherwise an empty string is
                // returned.
                rc = RegQueryValueEx(hKey, ref valName, 0, ref dwType, ref valTxt, ref dwcbData);
                if (rc == ERROR_SUCCESS && dwcbData > 0)
                {
                    // Drops the terminating null counted in dwcbData: for "ABC" the query reports
                    // 4, and Left keeps 3 characters.
                    sValue = Strings.Left(valTxt, dwcbData - 1);
                }
            }
            // Reached on every path after a successful open, so the handle is closed whether or
            // not the query found anything.
            RetVal = -((RegCloseKey(hKey) == ERROR_SUCCESS) ? 1 : 0);
            if (RetVal == 0)
            {
                sValue = "closeRegErr";
            }
            return sValue;
        }

        /// <summary>
        /// Writes valText as REG_SZ under the machine-wide key, creating the key if needed. Both
        /// valName and valText are trimmed in place, so the caller's strings change. The result
        /// is false when the key cannot be opened, the value cannot be written or closing fails.
        /// </summary>
        public static bool RegWriteDat(ref string regSK, ref string valName, ref string valText)
        {
            int hKey;
            int RetVal;
            int rc;
            int dwcbData;
            int dwDisp = 0;
            bool ret;

            hKey = HKEY_LOCAL_MACHINE;
            SECURITY_ATTRIBUTES SA = default;
            string tmpVal = regSK;
            string lpClass = "";
            valName = Strings.Trim(valName);
            valText = Strings.Trim(valText);

            ret = true;

            // hKey is replaced by the opened handle. If this call fails, no handle exists, so the
            // method returns before any close.
            RetVal = -((RegCreateKeyEx(hKey, ref tmpVal, 0, ref lpClass, 0, KEY_ALL_ACCESS, ref SA, ref hKey, ref dwDisp) == ERROR_SUCCESS) ? 1 : 0);
            if (RetVal == 0)
                return false;

            // The length passed includes a terminating null.
            dwcbData = Strings.Len(valText) + 1;
            // A failed write only clears ret, so the handle below is still closed.
            rc = RegSetValueEx(hKey, ref valName, 0, REG_SZ, ref valText, dwcbData);
            if (rc != ERROR_SUCCESS)
                ret = false;
            RetVal = -((RegCloseKey(hKey) == ERROR_SUCCESS) ? 1 : 0);
            if (RetVal == 0)
                ret = false;
            return ret;
        }

        /// <summary>
        /// Deletes regSK under HKEY_LOCAL_MACHINE using the root handle directly, with no open
        /// step. It returns true only when RegDeleteKey reports ERROR_SUCCESS; a key that still has
        /// subkeys is not removed and gives false.
        /// </summary>
        public static bool RegDelKey(ref string regSK)
        {
            int RetVal;
            int hKey = HKEY_LOCAL_MACHINE;

            string tmpVal = regSK;

            RetVal = -((RegDeleteKey(hKey, ref tmpVal) == ERROR_SUCCESS) ? 1 : 0);
            if (RetVal != 0)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
    }
}
