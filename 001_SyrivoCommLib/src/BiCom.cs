/*
 * Wraps five btCommLib.dll functions for two-way communication with a Bluetooth peer: connect,
 * send, disconnect, and setting or reading a property by numeric id. Each public method calls its
 * private extern twin and returns the native int unchanged. Only btBiComConnect does more, copying
 * the target struct into unmanaged memory for the call. The class holds no state between calls.
 */
using System;
using System.Runtime.InteropServices;
using Syrivo.LibDef;

namespace Syrivo.CommLib
{
    /********************
     * BiCom
     */
    public class BiCom
    {
        #region NATIVE_METHODS

        /***************
         * Bluetooth対向機器への双方向通信接続要求
         */
        [DllImport("btCommLib.dll", EntryPoint = "btBiComConnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBiComConnect(IntPtr info,uint timeout);

        /***************
         * Bluetooth対向機器への双方向通信展開要求
         */
        [DllImport("btCommLib.dll", EntryPoint = "btBiComSend", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBiComSend(IntPtr buffer, uint dsize, uint output);

        /***************
         * Bluetooth対向機器への双方向通信切断要求
         */
        [DllImport("btCommLib.dll", EntryPoint = "btBiComDisconnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBiComDisconnect();

        /***************
         * BiCom機能のパラメータ設定
         */
        [DllImport("btCommLib.dll", EntryPoint = "btBiComSetProperty", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBiComSetProperty(uint id, IntPtr value);

        /***************
         * BiCom機能のパラメータ取得
         */
        [DllImport("btCommLib.dll", EntryPoint = "btBiComGetProperty", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBiComGetProperty(uint id, IntPtr value);

        #endregion

        #region EXPORT_METHODS

        /***************
         * Bluetooth対向機器への双方向通信接続要求
         */
        public static int btBiComConnect(Nullable<BT_BLUETOOTH_TARGET> info, uint timeout)
        {
            int ret = 0;
            // info_ starts as a default struct only so Marshal.SizeOf can size the unmanaged block
            // before the real value is chosen; the size depends on the struct type, not on its
            // field values.
            Nullable<BT_BLUETOOTH_TARGET> info_ = new BT_BLUETOOTH_TARGET();
            IntPtr infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));
            // A null argument is replaced by a fixed target with preset addr and name, so the
            // native side always gets a filled struct and never a null pointer.
            if (!info.HasValue)
            {
                info_ = new BT_BLUETOOTH_TARGET { addr = "FFFFFFFFFFFF", name = "KEYENCE_NULL_ARG_1" };
            }
            else
            {
                info_ = info;
            }
            // fDeleteOld is false because the freshly allocated block holds no earlier structure
            // that would need releasing.
            Marshal.StructureToPtr(info_, infoPtr, false);
            ret = NATIVE_btBiComConnect(infoPtr, timeout);
            // The block is freed as soon as the call returns, so the pointer handed to the native
            // side is valid only while btBiComConnect runs.
            Marshal.FreeCoTaskMem(infoPtr);
            return ret;
        }

        /***************
         * Bluetooth対向機器への双方向通信展開要求
         */
        public static int btBiComSend(IntPtr buffer, uint dsize, uint output)
        {
            int ret = 0;
            // buffer is passed as a raw pointer with no copy or length check here, so the caller
            // owns that memory and must keep it valid until the call returns.
            ret = NATIVE_btBiComSend(buffer, dsize, output);
            return ret;
        }

        /***************
         * Bluetooth対向機器への双方向通信切断要求
         */
        public static int btBiComDisconnect()
        {
            int ret = 0;
            ret = NATIVE_btBiComDisconnect();
            return ret;
        }

        /***************
         * BiCom機能のパラメータ設定
         */
        public static int btBiComSetProperty(uint id, IntPtr value)
        {
            int ret = 0;
            ret = NATIVE_btBiComSetProperty(id, value);
            return ret;
        }

        /***************
         * BiCom機能のパラメータ取得
         */
        public static int btBiComGetProperty(uint id, IntPtr value)
        {
            int ret = 0;
            ret = NATIVE_btBiComGetProperty(id, value);
            return ret;
        }

        #endregion
    }
}
