/*
 * Exposes four functions of the native btCommLib.dll as public static methods that pass their
 * arguments straight through and return the native integer result unchanged, keeping no managed
 * state.
 */
using System.Runtime.InteropServices;

namespace Syrivo.CommLib
{
    public class Usb
    {
        /// <summary>
        /// EntryPoint binds each extern to its exported name, so a missing DLL or export surfaces
        /// as an exception on the first call.
        /// </summary>
        [DllImport(@"btCommLib.dll", EntryPoint = "btUSBOpen", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btUSBOpen(uint funcType, uint storageType);

        [DllImport(@"btCommLib.dll", EntryPoint = "btUSBClose", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btUSBClose();

        [DllImport(@"btCommLib.dll", EntryPoint = "btUSBGetSetting", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btUSBGetSetting
            (ref int enable, ref uint funcType, ref uint storageType);

        [DllImport(@"btCommLib.dll", EntryPoint = "btUSBGetConnectStatus", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btUSBGetConnectStatus(ref int connect);

        public static int btUSBOpen(uint funcType, uint storageType)
        {
            int ret = 0;
            ret = NATIVE_btUSBOpen(funcType, storageType);
            return ret;
        }
        public static int btUSBClose()
        {
            int ret = 0;
            ret = NATIVE_btUSBClose();
            return ret;
        }
        /// <summary>
        /// The native call writes through the three ref arguments; callers read the settings from
        /// them afterwards, while the return value is only the native result.
        /// </summary>
        public static int btUSBGetSetting
            (ref int enable, ref uint funcType, ref uint storageType)
        {
            int ret = 0;
            ret = NATIVE_btUSBGetSetting(ref enable, ref funcType, ref storageType);
            return ret;
        }
        /// <summary>
        /// connect is filled in by the native call.
        /// </summary>
        public static int btUSBGetConnectStatus(ref int connect)
        {
            int ret = 0;
            ret = NATIVE_btUSBGetConnectStatus(ref connect);
            return ret;
        }
    }
}
