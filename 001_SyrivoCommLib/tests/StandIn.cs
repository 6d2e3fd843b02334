using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using Syrivo.LibDef;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Syrivo.CommLib.Tests
{
    /// <summary>
    /// The far side as the native stand-in sees it: the folder named by BT_STANDIN_DIR, and the
    /// result codes of stubs/native/btstub.h.
    /// </summary>
    static class StandIn
    {
        public const int PARAM = -1, NOT_OPEN = -2, INDEX = -3, NOT_FOUND = -4, EXISTS = -5, NO_FOLDER = -6, PIN = -7;

        public static readonly BT_BLUETOOTH_TARGET Peer = new BT_BLUETOOTH_TARGET { addr = "0011223344AA", name = "Peer One" };
        public static readonly BT_BLUETOOTH_TARGET Second = new BT_BLUETOOTH_TARGET { addr = "0011223344BB", name = "Peer Two" };
        public static readonly BT_BLUETOOTH_TARGET Away = new BT_BLUETOOTH_TARGET { addr = "00112233FFFF", name = "Away" };

        public static string Far(string name)
        {
            string dir = Environment.GetEnvironmentVariable("BT_STANDIN_DIR");
            return Path.Combine(string.IsNullOrEmpty(dir) ? Directory.GetCurrentDirectory() : dir, name);
        }

        /// <summary>Opens the radio with Peer and Second in range.</summary>
        public static void RadioWithPeers()
        {
            File.WriteAllText(Far("devices"), "0011223344AA Peer One\n0011223344BB Peer Two\n");
            Bluetooth.btBluetoothOpen();
        }

        public static StringBuilder S(string s) => new StringBuilder(s, 260);

        public static string LocalFile(string text)
        {
            string path = Path.GetTempFileName();
            File.WriteAllText(path, text);
            return path;
        }

        /// <summary>Calls a Set/Get pair that takes a pointer to a 4-byte value.</summary>
        public static int RoundTrip(Func<IntPtr, int> set, Func<IntPtr, int> get, int value)
        {
            IntPtr p = Marshal.AllocCoTaskMem(4);
            try
            {
                Marshal.WriteInt32(p, value);
                Assert.Equal(0, set(p));
                Marshal.WriteInt32(p, 0);
                Assert.Equal(0, get(p));
                return Marshal.ReadInt32(p);
            }
            finally { Marshal.FreeCoTaskMem(p); }
        }
    }
}
