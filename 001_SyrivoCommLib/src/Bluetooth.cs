/*
 * Wraps the native Bluetooth library btCommLib.dll as static methods, each making one native call
 * and returning its int result unchanged. Integers, raw pointers and StringBuilder buffers pass
 * straight through. Target and DUN property structures are first copied into a CoTaskMem block,
 * the block is handed to the native call, and it is freed before returning. When such an argument
 * is null, a structure with fixed field values is sent in its place, so the native side always
 * gets a pointer. Structures coming back are read from their block only when the native result is
 * 0, and the class has no fields, so nothing is kept between calls on the managed side.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

using btLibDef = Syrivo.LibDef;

namespace Syrivo.CommLib
{
    /// <summary>
    /// Has only static members: every public method forwards to the private extern of the same name
    /// with a NATIVE_ prefix, so adding an entry point means declaring both.
    /// </summary>
    public class Bluetooth
    {
        #region NATIVEメソッド

        /// <summary>
        /// Every declaration in this region uses CharSet.Unicode, so each StringBuilder argument is
        /// marshaled as a UTF-16 buffer; by default a StringBuilder goes both in and out, so the
        /// native side may write back into it.
        /// </summary>
        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothOpen", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothOpen();

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothClose", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothClose();

        /// <summary>
        /// The marshaler neither inspects nor copies the memory behind value; the caller must
        /// allocate it and keep it valid for the whole call.
        /// </summary>
        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothSetLocalInfo", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothSetLocalInfo(
            UInt32      id,
            IntPtr      value);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothGetLocalInfo", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothGetLocalInfo(
            UInt32      id,
            IntPtr      value);

        /// <summary>
        /// devnum is declared by ref, so the native function can write back into the caller's
        /// variable through it.
        /// </summary>
        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothInquiry", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothInquiry(
            ref UInt32      devnum);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothCancelInquiry", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothCancelInquiry();

        /// <summary>
        /// Takes a raw pointer rather than a structure; the public wrapper allocates the block and
        /// converts it back to BT_BLUETOOTH_TARGET itself.
        /// </summary>
        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothGetInquiryResult", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothGetInquiryResult(
            UInt32          index,
            IntPtr          info);

        /// <summary>
        /// pin travels as a writable UTF-16 buffer next to a separate pinlen value, and nothing
        /// here checks one against the other.
        /// </summary>
        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothPairing", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothPairing(
            IntPtr          info,
            UInt32          pinlen,
            StringBuilder   pin);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothUnPairing", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothUnPairing(
            IntPtr          info);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothSPPConnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothSPPConnect(
            IntPtr          info,
            UInt32          timeout);

        /// <summary>
        /// buffer is a caller-owned unmanaged pointer; dsize goes by value and ssize by ref, so the
        /// native call can report back through ssize.
        /// </summary>
        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothSPPSend", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothSPPSend(
            IntPtr          buffer,
            UInt32          dsize,
            ref UInt32      ssize);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothSPPRecv", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothSPPRecv(
            IntPtr          buffer,
            UInt32          dsize,
            ref UInt32      rsize);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothSPPDisconnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothSPPDisconnect();

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothHSPConnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothHSPConnect(
            IntPtr          info);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothHSPSetGain", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothHSPSetGain(
            UInt32          spkgain,
            UInt32          micgain);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothHSPGetGain", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothHSPGetGain(
            ref UInt32      spkgain,
            ref UInt32      micgain);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothHSPDisconnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothHSPDisconnect();

        /// <summary>
        /// Both structures go over as pointers to blocks that the public wrapper fills, while
        /// entryname goes as a StringBuilder buffer between them.
        /// </summary>
        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothDUNSetProperty", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothDUNSetProperty(
            IntPtr          info,
            StringBuilder   entryname,
            IntPtr          prop);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothDUNGetProperty", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothDUNGetProperty(
            IntPtr          info,
            StringBuilder   entryname,
            IntPtr          prop);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothDUNConnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothDUNConnect(
            IntPtr          info,
            StringBuilder   entryname);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothDUNDisconnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothDUNDisconnect();

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothFTPConnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothFTPConnect(
            IntPtr          info,
            StringBuilder   password);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothFTPPut", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothFTPPut(
            StringBuilder   lpath,
            StringBuilder   rpath);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothFTPGet", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothFTPGet(
            StringBuilder   lpath,
            StringBuilder   rpath);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothFTPDelete", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothFTPDelete(
            StringBuilder   rpath);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothFTPDisconnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothFTPDisconnect();

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothPANConnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothPANConnect(
            IntPtr          info);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothPANDisconnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothPANDisconnect();

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothHIDConnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothHIDConnect(
            IntPtr          info);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothHIDDisconnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothHIDDisconnect();

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothHIDDeviceOpen", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothHIDDeviceOpen(
            UInt32          openmode);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothHIDDeviceConnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothHIDDeviceConnect(
            IntPtr          info);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothHIDDeviceDisconnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothHIDDeviceDisconnect();

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothHIDDeviceSend", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothHIDDeviceSend(
            UInt32          control_key,
            UInt32          key);

        /// <summary>
        /// The target goes out as a pointer while the two state values go by ref; the wrapper
        /// relies on this split when it decides what to copy back.
        /// </summary>
        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothHIDDeviceGetInfo", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothHIDDeviceGetInfo(
            IntPtr          info,
            ref UInt32      connectstate,
            ref UInt32      keyledstate);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothGetPairDevice", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothGetPairDevice(
            ref UInt32      devnum);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothGetPairDeviceResult", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothGetPairDeviceResult(
            UInt32          index,
            IntPtr          info);

        /// <summary>
        /// Same raw-pointer contract as btBluetoothSetLocalInfo: the memory at value belongs to the
        /// caller.
        /// </summary>
        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothSetConnectInfo", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothSetConnectInfo(
            UInt32          id,
            IntPtr          value);

        [DllImport("btCommLib.dll", EntryPoint = "btBluetoothGetConnectInfo", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btBluetoothGetConnectInfo(
            UInt32          id,
            IntPtr          value);

        #endregion

        #region 公開メソッド

        /// <summary>
        /// Returns whatever the native call returns; no method in this class checks whether this
        /// one was called first.
        /// </summary>
        public static int btBluetoothOpen()
        {
            // Starts at 0, but every path overwrites it with the native result before the return,
            // as in each wrapper below.
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothOpen();

            return ret;
        }

        public static int btBluetoothClose()
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothClose();

            return ret;
        }

        /// <summary>
        /// Forwards id and value only; the caller keeps ownership of the memory at value before and
        /// after the call.
        /// </summary>
        public static int btBluetoothSetLocalInfo(
            UInt32      id,
            IntPtr      value)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothSetLocalInfo(id, value);

            return ret;
        }

        /// <summary>
        /// Any output lands in the caller's memory at value, and since the wrapper never looks at
        /// the result, the caller must check it before trusting that memory.
        /// </summary>
        public static int btBluetoothGetLocalInfo(
            UInt32      id,
            IntPtr      value)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothGetLocalInfo(id, value);

            return ret;
        }

        /// <summary>
        /// devnum is forwarded by ref, so whatever the native side stores reaches the caller's
        /// variable directly, whatever the return code.
        /// </summary>
        public static int btBluetoothInquiry(
            ref UInt32      devnum)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothInquiry(ref devnum);

            return ret;
        }

        public static int btBluetoothCancelInquiry()
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothCancelInquiry();

            return ret;
        }

        /// <summary>
        /// Reads one BT_BLUETOOTH_TARGET into info in four steps: allocate a block sized from the
        /// structure, let the native call fill it, convert it if the result is 0, then free it. On
        /// any other result info keeps the value the caller passed in.
        /// </summary>
        public static int btBluetoothGetInquiryResult(
            UInt32                  index,
            ref btLibDef.BT_BLUETOOTH_TARGET    info)
        {
            int ret = 0;
            // This instance only supplies a value for Marshal.SizeOf; on success it is replaced by
            // the converted structure.
            btLibDef.BT_BLUETOOTH_TARGET    info_ = new btLibDef.BT_BLUETOOTH_TARGET();

            // The size comes from the structure's unmanaged layout, not its managed one, so the
            // marshaling attributes in Syrivo.LibDef decide how large the block is.
            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));

            // API呼び出し
            ret = NATIVE_btBluetoothGetInquiryResult(
                index,
                infoPtr);

            // 構造体に変換
            if(ret == 0)
            {
                // The conversion runs only on success because CoTaskMem memory is not zeroed, so a
                // failed call would otherwise produce a structure built from leftover bytes.
                info_ = (btLibDef.BT_BLUETOOTH_TARGET)Marshal.PtrToStructure(
                    infoPtr,
                    typeof(btLibDef.BT_BLUETOOTH_TARGET));
                // The ref parameter is written only here, so a nonzero result leaves the caller's
                // variable exactly as it was.
                info = info_;
            }

            // Freed on both paths; PtrToStructure has already copied the contents, including
            // strings, into managed fields, so nothing refers to the block afterwards.
            Marshal.FreeCoTaskMem(infoPtr);

            return ret;
        }

        /// <summary>
        /// Sends a target and a PIN buffer to the native call. When info is null, a structure with
        /// the fixed addr and name strings below is marshaled instead, so the native function gets
        /// a filled block rather than a null pointer; pin and pinlen pass through unchanged.
        /// </summary>
        public static int btBluetoothPairing(
            btLibDef.BT_BLUETOOTH_TARGET?    info,
            UInt32          pinlen,
            StringBuilder   pin)
        {
            int ret = 0;
            // Declared nullable so the else branch can assign info directly; the initial value
            // only feeds Marshal.SizeOf.
            btLibDef.BT_BLUETOOTH_TARGET?   info_ = new btLibDef.BT_BLUETOOTH_TARGET();

            // Boxing a nullable that holds a value yields the underlying structure, so
            // Marshal.SizeOf measures BT_BLUETOOTH_TARGET itself.
            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));

            // 構造体をマーシャリングする
            if(info == null)
            {
                // A null info becomes this structure with constant field values, which the native
                // side receives like any other target.
                info_ = new btLibDef.BT_BLUETOOTH_TARGET
                {
                    addr = "FFFFFFFFFFFF",
                    name = "KEYENCE_NULL_ARG_1",
                };
            }
            else
            {
                // Takes a copy of the caller's structure; nothing is marshaled back, so the
                // caller's variable never changes here.
                info_ = info;
            }
            // fDeleteOld is false because the block is freshly allocated and holds no earlier
            // structure whose fields would need releasing.
            Marshal.StructureToPtr(info_, infoPtr, false);

            // API呼び出し
            ret = NATIVE_btBluetoothPairing(
                infoPtr,
                pinlen,
                pin);

            // Freed right after the native call; nothing is read from the block, so only the
            // return code reports the outcome.
            Marshal.FreeCoTaskMem(infoPtr);

            return ret;
        }

        /// <summary>
        /// Same null handling and single-block lifetime as btBluetoothPairing, without the PIN
        /// arguments.
        /// </summary>
        public static int btBluetoothUnPairing(
            btLibDef.BT_BLUETOOTH_TARGET?    info)
        {
            int ret = 0;
            btLibDef.BT_BLUETOOTH_TARGET?   info_ = new btLibDef.BT_BLUETOOTH_TARGET();

            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));

            // 構造体をマーシャリングする
            if(info == null)
            {
                info_ = new btLibDef.BT_BLUETOOTH_TARGET
                {
                    addr = "FFFFFFFFFFFF",
                    name = "KEYENCE_NULL_ARG_1",
                };
            }
            else
            {
                info_ = info;
            }
            // Fills the new block with either the caller's target or the fixed one before the
            // native call sees it.
            Marshal.StructureToPtr(info_, infoPtr, false);

            // API呼び出し
            ret = NATIVE_btBluetoothUnPairing(
                infoPtr);

            Marshal.FreeCoTaskMem(infoPtr);

            return ret;
        }

        /// <summary>
        /// Marshals the target as btBluetoothPairing does, and forwards timeout as given, with no
        /// limit or default applied by the wrapper.
        /// </summary>
        public static int btBluetoothSPPConnect(
            btLibDef.BT_BLUETOOTH_TARGET?    info,
            UInt32          timeout)
        {
            int ret = 0;
            btLibDef.BT_BLUETOOTH_TARGET?   info_ = new btLibDef.BT_BLUETOOTH_TARGET();

            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));

            // 構造体をマーシャリングする
            if(info == null)
            {
                // The same fixed target is used for a null argument in every connect wrapper, so
                // their null behaviour matches.
                info_ = new btLibDef.BT_BLUETOOTH_TARGET
                {
                    addr = "FFFFFFFFFFFF",
                    name = "KEYENCE_NULL_ARG_1",
                };
            }
            else
            {
                info_ = info;
            }
            Marshal.StructureToPtr(info_, infoPtr, false);

            // API呼び出し
            ret = NATIVE_btBluetoothSPPConnect(
                infoPtr,
                timeout);

            Marshal.FreeCoTaskMem(infoPtr);

            return ret;
        }

        /// <summary>
        /// Pure pass-through: the caller allocates buffer, keeps it valid for the call and reads
        /// ssize afterwards; the wrapper neither copies the data nor compares ssize with dsize.
        /// </summary>
        public static int btBluetoothSPPSend(
            IntPtr          buffer,
            UInt32          dsize,
            ref UInt32      ssize)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothSPPSend(
                buffer,
                dsize,
                ref ssize);

            return ret;
        }

        /// <summary>
        /// Mirror of btBluetoothSPPSend: the native side writes into the caller's buffer and rsize
        /// comes back by ref; a buffer shorter than dsize bytes is not detected here.
        /// </summary>
        public static int btBluetoothSPPRecv(
            IntPtr          buffer,
            UInt32          dsize,
            ref UInt32      rsize)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothSPPRecv(
                buffer,
                dsize,
                ref rsize);

            return ret;
        }

        /// <summary>
        /// Takes no target, so the native library alone decides which link this call acts on.
        /// </summary>
        public static int btBluetoothSPPDisconnect()
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothSPPDisconnect();

            return ret;
        }

        /// <summary>
        /// Same marshaling pattern as btBluetoothSPPConnect, but without a timeout argument.
        /// </summary>
        public static int btBluetoothHSPConnect(
            btLibDef.BT_BLUETOOTH_TARGET?    info)
        {
            int ret = 0;
            btLibDef.BT_BLUETOOTH_TARGET?   info_ = new btLibDef.BT_BLUETOOTH_TARGET();

            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));

            // 構造体をマーシャリングする
            if(info == null)
            {
                info_ = new btLibDef.BT_BLUETOOTH_TARGET
                {
                    addr = "FFFFFFFFFFFF",
                    name = "KEYENCE_NULL_ARG_1",
                };
            }
            else
            {
                info_ = info;
            }
            Marshal.StructureToPtr(info_, infoPtr, false);

            // API呼び出し
            ret = NATIVE_btBluetoothHSPConnect(
                infoPtr);

            Marshal.FreeCoTaskMem(infoPtr);

            return ret;
        }

        /// <summary>
        /// Both gains are forwarded as unsigned 32-bit values, with no range check in this wrapper.
        /// </summary>
        public static int btBluetoothHSPSetGain(
            UInt32          spkgain,
            UInt32          micgain)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothHSPSetGain(
                spkgain,
                micgain);

            return ret;
        }

        /// <summary>
        /// The gains come straight back through the ref arguments and are not guarded by the result
        /// check that the structure readers use.
        /// </summary>
        public static int btBluetoothHSPGetGain(
            ref UInt32      spkgain,
            ref UInt32      micgain)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothHSPGetGain(
                ref spkgain,
                ref micgain);

            return ret;
        }

        public static int btBluetoothHSPDisconnect()
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothHSPDisconnect();

            return ret;
        }

        /// <summary>
        /// Marshals two structures into two separate blocks, the target and the DUN property. Each
        /// nullable argument is handled on its own: passing null for info with a real prop sends
        /// the fixed target together with the caller's property. entryname goes between them as a
        /// Unicode buffer.
        /// </summary>
        public static int btBluetoothDUNSetProperty(
            btLibDef.BT_BLUETOOTH_TARGET?            info,
            StringBuilder           entryname,
            btLibDef.BT_BLUETOOTH_DUN_PROPERTY?    prop)
        {
            int ret = 0;
            btLibDef.BT_BLUETOOTH_TARGET?          info_ = new btLibDef.BT_BLUETOOTH_TARGET();
            // Like info_, this nullable initial value only serves to size the second block.
            btLibDef.BT_BLUETOOTH_DUN_PROPERTY?  prop_ = new btLibDef.BT_BLUETOOTH_DUN_PROPERTY();

            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));
            // Both blocks are allocated before either is filled, and both are freed together after
            // the call.
            IntPtr  propPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(prop_));

            // 構造体をマーシャリングする
            if(info == null)
            {
                info_ = new btLibDef.BT_BLUETOOTH_TARGET
                {
                    addr = "FFFFFFFFFFFF",
                    name = "KEYENCE_NULL_ARG_1",
                };
            }
            else
            {
                info_ = info;
            }
            Marshal.StructureToPtr(info_, infoPtr, false);

            // 構造体をマーシャリングする
            if(prop == null)
            {
                // A null prop is replaced by these constant strings in all three fields.
                prop_ = new btLibDef.BT_BLUETOOTH_DUN_PROPERTY
                {
                    telnumber = "1234567890",
                    username = "KEYENCE_NULL_ARG_3",
                    password = "FFFFFFFFFFFF",
                };
            }
            else
            {
                prop_ = prop;
            }
            // fDeleteOld is false here too, since the block is new.
            Marshal.StructureToPtr(prop_, propPtr, false);

            // API呼び出し
            ret = NATIVE_btBluetoothDUNSetProperty(
                infoPtr,
                entryname,
                propPtr);

            // Freed in the order they were allocated; nothing is read back from either block.
            Marshal.FreeCoTaskMem(infoPtr);
            Marshal.FreeCoTaskMem(propPtr);

            return ret;
        }

        /// <summary>
        /// Reads a target and a DUN property in one call. Both parameters are non-nullable refs,
        /// but their incoming values are ignored, since the blocks are not filled from them before
        /// the native call. Both are replaced together, and only when the result is 0.
        /// </summary>
        public static int btBluetoothDUNGetProperty(
            ref btLibDef.BT_BLUETOOTH_TARGET              info,
            StringBuilder                 entryname,
            ref btLibDef.BT_BLUETOOTH_DUN_PROPERTY    prop)
        {
            int ret = 0;
            btLibDef.BT_BLUETOOTH_TARGET    info_ = new btLibDef.BT_BLUETOOTH_TARGET();
            btLibDef.BT_BLUETOOTH_DUN_PROPERTY   prop_ = new btLibDef.BT_BLUETOOTH_DUN_PROPERTY();

            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));
            // Sized and allocated like the target block; both stay alive until after the
            // conversions.
            IntPtr  propPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(prop_));

            // API呼び出し
            ret = NATIVE_btBluetoothDUNGetProperty(
                infoPtr,
                entryname,
                propPtr);

            // 構造体に変換
            if(ret == 0)
            {
                // Both conversions sit under one check, so the caller never receives a new info
                // paired with an old prop, or the reverse.
                info_ = (btLibDef.BT_BLUETOOTH_TARGET)Marshal.PtrToStructure(
                    infoPtr,
                    typeof(btLibDef.BT_BLUETOOTH_TARGET));
                prop_ = (btLibDef.BT_BLUETOOTH_DUN_PROPERTY)Marshal.PtrToStructure(
                    propPtr,
                    typeof(btLibDef.BT_BLUETOOTH_DUN_PROPERTY));
                info = info_;
                prop = prop_;
            }

            // Released on both paths, after any conversion has copied the data out.
            Marshal.FreeCoTaskMem(infoPtr);
            Marshal.FreeCoTaskMem(propPtr);

            return ret;
        }

        /// <summary>
        /// The target follows the same null rule as the other connect wrappers, and entryname goes
        /// as a Unicode buffer.
        /// </summary>
        public static int btBluetoothDUNConnect(
            btLibDef.BT_BLUETOOTH_TARGET?    info,
            StringBuilder   entryname)
        {
            int ret = 0;
            btLibDef.BT_BLUETOOTH_TARGET?   info_ = new btLibDef.BT_BLUETOOTH_TARGET();

            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));

            // 構造体をマーシャリングする
            if(info == null)
            {
                info_ = new btLibDef.BT_BLUETOOTH_TARGET
                {
                    addr = "FFFFFFFFFFFF",
                    name = "KEYENCE_NULL_ARG_1",
                };
            }
            else
            {
                info_ = info;
            }
            Marshal.StructureToPtr(info_, infoPtr, false);

            // API呼び出し
            ret = NATIVE_btBluetoothDUNConnect(
                infoPtr,
                entryname);

            Marshal.FreeCoTaskMem(infoPtr);

            return ret;
        }

        /// <summary>
        /// Like the other disconnect wrappers, it passes nothing and returns the native code
        /// unchanged.
        /// </summary>
        public static int btBluetoothDUNDisconnect()
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothDUNDisconnect();

            return ret;
        }

        /// <summary>
        /// password is a StringBuilder, so it is marshaled as an in/out UTF-16 buffer; a null
        /// StringBuilder reaches the native side as a null pointer.
        /// </summary>
        public static int btBluetoothFTPConnect(
            btLibDef.BT_BLUETOOTH_TARGET?    info,
            StringBuilder   password)
        {
            int ret = 0;
            btLibDef.BT_BLUETOOTH_TARGET?   info_ = new btLibDef.BT_BLUETOOTH_TARGET();

            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));

            // 構造体をマーシャリングする
            if(info == null)
            {
                info_ = new btLibDef.BT_BLUETOOTH_TARGET
                {
                    addr = "FFFFFFFFFFFF",
                    name = "KEYENCE_NULL_ARG_1",
                };
            }
            else
            {
                info_ = info;
            }
            Marshal.StructureToPtr(info_, infoPtr, false);

            // API呼び出し
            ret = NATIVE_btBluetoothFTPConnect(
                infoPtr,
                password);

            Marshal.FreeCoTaskMem(infoPtr);

            return ret;
        }

        /// <summary>
        /// Both paths are forwarded as Unicode buffers; the wrapper does not check that they exist
        /// or are well formed.
        /// </summary>
        public static int btBluetoothFTPPut(
            StringBuilder   lpath,
            StringBuilder   rpath)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothFTPPut(
                lpath,
                rpath);

            return ret;
        }

        /// <summary>
        /// Same argument order as btBluetoothFTPPut, lpath then rpath, so swapping them at a call
        /// site is not caught here.
        /// </summary>
        public static int btBluetoothFTPGet(
            StringBuilder   lpath,
            StringBuilder   rpath)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothFTPGet(
                lpath,
                rpath);

            return ret;
        }

        /// <summary>
        /// Only rpath is sent; no lpath is involved.
        /// </summary>
        public static int btBluetoothFTPDelete(
            StringBuilder   rpath)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothFTPDelete(rpath);

            return ret;
        }

        public static int btBluetoothFTPDisconnect()
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothFTPDisconnect();

            return ret;
        }

        /// <summary>
        /// Follows the target-only pattern of btBluetoothHSPConnect: one block, a null argument
        /// replaced by fixed values, the block freed after the call.
        /// </summary>
        public static int btBluetoothPANConnect(
            btLibDef.BT_BLUETOOTH_TARGET?    info)
        {
            int ret = 0;
            btLibDef.BT_BLUETOOTH_TARGET?   info_ = new btLibDef.BT_BLUETOOTH_TARGET();

            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));

            // 構造体をマーシャリングする
            if(info == null)
            {
                info_ = new btLibDef.BT_BLUETOOTH_TARGET
                {
                    addr = "FFFFFFFFFFFF",
                    name = "KEYENCE_NULL_ARG_1",
                };
            }
            else
            {
                info_ = info;
            }
            Marshal.StructureToPtr(info_, infoPtr, false);

            // API呼び出し
            ret = NATIVE_btBluetoothPANConnect(
                infoPtr);

            Marshal.FreeCoTaskMem(infoPtr);

            return ret;
        }

        /// <summary>
        /// No arguments are forwarded, so the result code is the only feedback.
        /// </summary>
        public static int btBluetoothPANDisconnect()
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothPANDisconnect();

            return ret;
        }

        /// <summary>
        /// Same single-block target marshaling as btBluetoothPANConnect.
        /// </summary>
        public static int btBluetoothHIDConnect(
            btLibDef.BT_BLUETOOTH_TARGET?    info)
        {
            int ret = 0;
            btLibDef.BT_BLUETOOTH_TARGET?   info_ = new btLibDef.BT_BLUETOOTH_TARGET();

            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));

            // 構造体をマーシャリングする
            if(info == null)
            {
                info_ = new btLibDef.BT_BLUETOOTH_TARGET
                {
                    addr = "FFFFFFFFFFFF",
                    name = "KEYENCE_NULL_ARG_1",
                };
            }
            else
            {
                info_ = info;
            }
            Marshal.StructureToPtr(info_, infoPtr, false);

            // API呼び出し
            ret = NATIVE_btBluetoothHIDConnect(
                infoPtr);

            Marshal.FreeCoTaskMem(infoPtr);

            return ret;
        }

        public static int btBluetoothHIDDisconnect()
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothHIDDisconnect();

            return ret;
        }

        /// <summary>
        /// openmode is forwarded unchanged and is not interpreted by the wrapper.
        /// </summary>
        public static int btBluetoothHIDDeviceOpen(
            UInt32          openmode)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothHIDDeviceOpen(openmode);

            return ret;
        }

        /// <summary>
        /// Same null rule and block lifetime as the other target-only connect wrappers.
        /// </summary>
        public static int btBluetoothHIDDeviceConnect(
            btLibDef.BT_BLUETOOTH_TARGET?    info)
        {
            int ret = 0;
            btLibDef.BT_BLUETOOTH_TARGET?   info_ = new btLibDef.BT_BLUETOOTH_TARGET();

            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));

            // 構造体をマーシャリングする
            if(info == null)
            {
                info_ = new btLibDef.BT_BLUETOOTH_TARGET
                {
                    addr = "FFFFFFFFFFFF",
                    name = "KEYENCE_NULL_ARG_1",
                };
            }
            else
            {
                info_ = info;
            }
            Marshal.StructureToPtr(info_, infoPtr, false);

            // API呼び出し
            ret = NATIVE_btBluetoothHIDDeviceConnect(
                infoPtr);

            Marshal.FreeCoTaskMem(infoPtr);

            return ret;
        }

        public static int btBluetoothHIDDeviceDisconnect()
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothHIDDeviceDisconnect();

            return ret;
        }

        /// <summary>
        /// control_key and key are forwarded as two separate unsigned values, with no validation
        /// and no combining.
        /// </summary>
        public static int btBluetoothHIDDeviceSend(
            UInt32          control_key,
            UInt32          key)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothHIDDeviceSend(
                control_key,
                key);

            return ret;
        }

        /// <summary>
        /// Mixes both return styles. The target is read back from a block only when the result is
        /// 0, while connectstate and keyledstate go by ref straight to the native call and are not
        /// guarded by that check.
        /// </summary>
        public static int btBluetoothHIDDeviceGetInfo(
            ref btLibDef.BT_BLUETOOTH_TARGET  info,
            ref UInt32      connectstate,
            ref UInt32      keyledstate)
        {
            int ret = 0;
            // Only sizes the block; on success it is overwritten by the converted structure.
            btLibDef.BT_BLUETOOTH_TARGET    info_ = new btLibDef.BT_BLUETOOTH_TARGET();

            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));

            // API呼び出し
            ret = NATIVE_btBluetoothHIDDeviceGetInfo(
                infoPtr,
                ref connectstate,
                ref keyledstate);

            // 構造体に変換
            if(ret == 0)
            {
                info_ = (btLibDef.BT_BLUETOOTH_TARGET)Marshal.PtrToStructure(
                    infoPtr,
                    typeof(btLibDef.BT_BLUETOOTH_TARGET));
                // info changes only on a 0 result, unlike the two state values.
                info = info_;
            }

            Marshal.FreeCoTaskMem(infoPtr);

            return ret;
        }

        /// <summary>
        /// Like btBluetoothInquiry, its only output is the value written through devnum.
        /// </summary>
        public static int btBluetoothGetPairDevice(
            ref UInt32      devnum)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothGetPairDevice(ref devnum);

            return ret;
        }

        /// <summary>
        /// Same allocate, call, convert-on-0, free sequence as btBluetoothGetInquiryResult, against
        /// the native GetPairDeviceResult entry point.
        /// </summary>
        public static int btBluetoothGetPairDeviceResult(
            UInt32                  index,
            ref btLibDef.BT_BLUETOOTH_TARGET    info)
        {
            int ret = 0;
            btLibDef.BT_BLUETOOTH_TARGET    info_ = new btLibDef.BT_BLUETOOTH_TARGET();

            IntPtr  infoPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(info_));

            // API呼び出し
            ret = NATIVE_btBluetoothGetPairDeviceResult(
                index,
                infoPtr);

            // 構造体に変換
            if(ret == 0)
            {
                info_ = (btLibDef.BT_BLUETOOTH_TARGET)Marshal.PtrToStructure(
                    infoPtr,
                    typeof(btLibDef.BT_BLUETOOTH_TARGET));
                info = info_;
            }

            // Freed whether or not the conversion ran.
            Marshal.FreeCoTaskMem(infoPtr);

            return ret;
        }

        /// <summary>
        /// Same pass-through contract as btBluetoothSetLocalInfo: the caller owns the memory at
        /// value, and the wrapper does not interpret id.
        /// </summary>
        public static int btBluetoothSetConnectInfo(
            UInt32          id,
            IntPtr          value)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothSetConnectInfo(id, value);

            return ret;
        }

        /// <summary>
        /// Any output lands in the caller's memory at value; the wrapper returns the native code
        /// without checking it.
        /// </summary>
        public static int btBluetoothGetConnectInfo(
            UInt32          id,
            IntPtr          value)
        {
            int ret = 0;

            // API呼び出し
            ret = NATIVE_btBluetoothGetConnectInfo(id, value);

            return ret;
        }

        #endregion
    }
}
