/*
 * Exposes seven btCommLib.dll functions for a session with a peer device: listening for or opening
 * a connection, disconnecting, and sending, fetching, deleting or renaming files. Each public
 * method forwards its arguments unchanged to the matching private extern and returns its int
 * result, with no checks and no state kept in the class. Every call takes a timeout and a
 * cancelKey, both handed straight to the native side. File names travel as StringBuilder objects,
 * which the marshaler sends as UTF-16 buffers because of CharSet.Unicode.
 */
using System.Runtime.InteropServices;
using System.Text;

namespace Syrivo.CommLib
{
    public class KProtocol
    {
        #region NATIVE_METHODS

        /***************
         * BT等待接続
         */
        [DllImport("btCommLib.dll", EntryPoint = "btCommListen", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btCommListen(uint timeout, uint cancelKey, StringBuilder filename);

        /***************
         * BT接続
         */
        [DllImport("btCommLib.dll", EntryPoint = "btCommConnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btCommConnect(uint timeout, uint cancelKey);

        /***************
         * BT切断
         */
        [DllImport("btCommLib.dll", EntryPoint = "btCommDisconnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btCommDisconnect(uint timeout, uint cancelKey);

        /***************
         * BTファイル
         */
        [DllImport("btCommLib.dll", EntryPoint = "btCommPutFile", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btCommPutFile(StringBuilder localFile, StringBuilder remoteFile, bool overWrite, bool createFolder, uint timeout, uint cancelKey);

        /***************
         * BTファイル取得
         */
        [DllImport("btCommLib.dll", EntryPoint = "btCommGetFile", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btCommGetFile(StringBuilder remoteFile, StringBuilder localFile, uint timeout, uint cancelKey);

        /***************
         * BT_ファイル削除
         */
        [DllImport("btCommLib.dll", EntryPoint = "btCommRemoveFile", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btCommRemoveFile(StringBuilder remoteFile, uint timeout, uint cancelKey);

        /***************
         * BTファイル名変更
         */
        [DllImport("btCommLib.dll", EntryPoint = "btCommRenameFile", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btCommRenameFile(StringBuilder oldFile, StringBuilder newFile, uint timeout, uint cancelKey);

        #endregion

        #region EXPORT_METHODS

        /***************
         * BT接続(リスナ)
         */
        public static int btCommListen(uint timeout, uint cancelKey, StringBuilder filename)
        {
            int ret = 0;
            // filename is a StringBuilder so the native side can write text back into it; the
            // marshaler gives it room only up to the builder's Capacity, so the caller must size
            // the builder before calling.
            ret = NATIVE_btCommListen(
                timeout,cancelKey,filename);
            return ret;
        }

        /***************
         * BT接続(コネクタ)
         */
        public static int btCommConnect(uint timeout, uint cancelKey)
        {
            int ret = 0;
            ret = NATIVE_btCommConnect(
                timeout,cancelKey);
            return ret;
        }

        /***************
         * BT切断　
         */
        public static int btCommDisconnect(uint timeout, uint cancelKey)
        {
            int ret = 0;
            ret = NATIVE_btCommDisconnect(timeout, cancelKey);
            return ret;
        }

        /***************
         * BTファイル送信
         */
        public static int btCommPutFile(StringBuilder localFile, StringBuilder remoteFile, bool overWrite, bool createFolder, uint timeout, uint cancelKey)
        {
            int ret = 0;
            // overWrite and createFolder have no MarshalAs, so each goes across with the default
            // four-byte Win32 BOOL layout.
            ret = NATIVE_btCommPutFile(
                localFile,remoteFile,overWrite,createFolder,timeout,cancelKey);
            return ret;
        }

        /***************
         * BTファイル受信
         */
        public static int btCommGetFile(StringBuilder remoteFile, StringBuilder localFile, uint timeout, uint cancelKey)
        {
            int ret = 0;
            // remoteFile comes first and localFile second, the reverse of btCommPutFile; both are
            // StringBuilder, so the compiler cannot catch a swapped pair.
            ret = NATIVE_btCommGetFile(
                remoteFile,localFile,timeout,cancelKey);
            return ret;
        }

        public static int btCommRemoveFile(StringBuilder remoteFile, uint timeout, uint cancelKey)
        {
            int ret = 0;
            ret = NATIVE_btCommRemoveFile(remoteFile,timeout,cancelKey);
            return ret;
        }

        public static int btCommRenameFile(StringBuilder oldFile, StringBuilder newFile, uint timeout, uint cancelKey)
        {
            int ret = 0;
            // oldFile and newFile share one type as well, so their order is likewise not checked
            // at compile time; the result is returned without interpretation.
            ret = NATIVE_btCommRenameFile(oldFile,newFile,timeout,cancelKey);
            return ret;
        }
        
        #endregion
    }
}
