using System.Runtime.InteropServices;

namespace Syrivo.LibDef
{
    /// <summary>
    /// A Bluetooth peer: its address (12 hex digits) and its name.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    public struct BT_BLUETOOTH_TARGET
    {
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 13)]
        public string addr;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 64)]
        public string name;
    }

    /// <summary>
    /// A dial-up entry: the number to call and the account used on it.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    public struct BT_BLUETOOTH_DUN_PROPERTY
    {
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 64)]
        public string telnumber;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 64)]
        public string username;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 64)]
        public string password;
    }

    /// <summary>
    /// Database access information for the request server.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BT_RQ_DBINFO
    {
    }

    /// <summary>
    /// Data property of a database access table.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BT_RQ_DBPROP
    {
    }
}
