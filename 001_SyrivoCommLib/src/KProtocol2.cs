/*
 * Wraps the btUnifyLib.dll communication API: choosing a route and a port number, opening or
 * closing a session as listener or connector, sending, fetching, deleting, renaming, compressing
 * and decompressing files, sending log files, cancelling, setting or reading a host IP address and
 * a nickname, and a resolver request. Unlike KProtocol, the session and file calls take a timeout
 * but no cancel key, and btComm2Cancel is a separate call. Most public methods pass their
 * arguments straight to the private extern and return its int unchanged. Three getters,
 * btComm2UnCompressFile, btGetHostIPaddr and btGetNickname, instead let the native side fill a
 * private buffer and then copy that text into the caller's StringBuilder.
 */
using System.Runtime.InteropServices;
using System.Text;

namespace Syrivo.CommLib
{
    /**************
     * KProtocol2 クラス
     */
    public class KProtocol2
    {
        #region NATIVE_METHODS

        /***********
             * ポート設定
             */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2SetDev", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2SetDev(uint route);

        /***************
         * ポート取得処理
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2GetDev", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2GetDev(ref uint route);

        /***************
         * 通信開始リスナ処理
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2Listen", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2Listen(uint timeout, StringBuilder filename);

        /***************
         * 通信開始コネクタ処理
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2Connect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2Connect(uint timeout);

        /***************
         * 通信切断処理
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2Disconnect", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2Disconnect(uint timeout);

        /***************
         * ファイル送信
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2PutFile", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2PutFile(StringBuilder localFile, StringBuilder remoteFile, uint timeout);

        /***************
         * ファイル受信
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2GetFile", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2GetFile(StringBuilder remoteFile, StringBuilder localFile, uint timeout);

        /***************
         * ログファイル送信
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2PutLogFiles", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2PutLogFiles(uint timeout);

        /***************
         * ファイル削除
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2RemoveFile", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2RemoveFile(StringBuilder remoteFile, uint timeout);

        /***************
         * ファイル名変更
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2RenameFile", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2RenameFile(StringBuilder remoteFileOrg, StringBuilder remoteFileNew, uint timeout);

        /***************
         * ファイル圧縮
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2CompressFile", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2CompressFile(StringBuilder remoteFile, StringBuilder compressFile, bool overwrite, uint timeout);

        /***************
         * ファイル解凍
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2UnCompressFile", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2UnCompressFile(StringBuilder compressFile, StringBuilder outFileName, bool overwrite, uint timeout);

        /***************
         * ファイル送信（圧縮拡張のみ）
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2PutFileCompress", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2PutFileCompress(StringBuilder localFile, StringBuilder remoteFile, uint timeout);

        /***************
         * ファイル受信（圧縮拡張のみ）
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2GetFileCompress", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2GetFileCompress(StringBuilder remoteFile, StringBuilder localFile, uint timeout);

        /***************
         * ポート指定
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2SetPort", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2SetPort(uint portNo);

        /***************
         * ポート取得
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2GetPort", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2GetPort(ref uint portNo);

        /***************
             * 処理キャンセル
             */
        [DllImport("btUnifyLib.dll", EntryPoint = "btComm2Cancel", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btComm2Cancel();

        /***************
             * IPアドレス設定
             */
        [DllImport("btUnifyLib.dll", EntryPoint = "btSetHostIPaddr", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btSetHostIPaddr(StringBuilder ipAddr);

        /***************
             * IPアドレス取得
             */
        [DllImport("btUnifyLib.dll", EntryPoint = "btGetHostIPaddr", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btGetHostIPaddr(StringBuilder ipAddr);

        /***************
         * ニックネーム設定
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btSetNickname", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btSetNickname(StringBuilder nickname);

        /***************
         * ニックネーム取得
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btGetNickname", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btGetNickname(StringBuilder nickname);

        /***************
         * ネットワークリゾルバ接続
         */
        [DllImport("btUnifyLib.dll", EntryPoint = "btNIResolverRequest", CharSet = CharSet.Unicode)]
        private static extern int NATIVE_btNIResolverRequest(uint adapter, StringBuilder server_ip, uint timeout);


        #endregion

        #region EXPORT_METHODS

        /***************
         * ポート設定
         */
        public static int btComm2SetDev(uint route)
        {
            int ret = 0;
            // route is passed unchecked; no range test happens on the C# side, and the value can
            // be read back with btComm2GetDev.
            ret = NATIVE_btComm2SetDev(route);
            return ret;
        }

        /***************
         * ポート取得
         */
        public static int btComm2GetDev(ref uint route)
        {
            int ret = 0;
            // ref passes the address of the caller's variable, so the native function writes the
            // current route straight into it.
            ret = NATIVE_btComm2GetDev(ref route);
            return ret;
        }

        /***************
         * 通信開始リスナ
         */
        public static int btComm2Listen(uint timeout, StringBuilder filename)
        {
            int ret = 0;
            // As in KProtocol.btCommListen, filename is an in/out buffer whose Capacity is the
            // room the marshaler gives the native side to write into.
            ret = NATIVE_btComm2Listen(timeout, filename);
            return ret;
        }

        /***************
         * 通信開始コネクタ
         */
        public static int btComm2Connect(uint timeout)
        {
            int ret = 0;
            ret = NATIVE_btComm2Connect(timeout);
            return ret;
        }

        /***************
         * 通信切断　
         */
        public static int btComm2Disconnect(uint timeout)
        {
            int ret = 0;
            ret = NATIVE_btComm2Disconnect(timeout);
            return ret;
        }

        /***************
         * ファイル送信
         */
        public static int btComm2PutFile(StringBuilder localFile, StringBuilder remoteFile, uint timeout)
        {
            int ret = 0;
            // The order is local file then remote file, the reverse of btComm2GetFile; both are
            // StringBuilder, so a swapped pair compiles without warning.
            ret = NATIVE_btComm2PutFile(localFile, remoteFile, timeout);
            return ret;
        }

        /***************
         * ファイル受信
         */
        public static int btComm2GetFile(StringBuilder remoteFile, StringBuilder localFile, uint timeout)
        {
            int ret = 0;
            ret = NATIVE_btComm2GetFile(remoteFile, localFile, timeout);
            return ret;
        }

        /***************
         * ログファイル送信
         */
        public static int btComm2PutLogFiles(uint timeout)
        {
            int ret = 0;
            // No file names are passed from C#, so this wrapper offers no control over which log
            // files are sent.
            ret = NATIVE_btComm2PutLogFiles(timeout);
            return ret;
        }


        /***************
         * ファイル削除
         */
        public static int btComm2RemoveFile(StringBuilder remoteFile, uint timeout)
        {
            int ret = 0;
            ret = NATIVE_btComm2RemoveFile(remoteFile, timeout);
            return ret;
        }

        /***************
         * ファイル名変更
         */
        public static int btComm2RenameFile(StringBuilder remoteFileOrg, StringBuilder remoteFileNew, uint timeout)
        {
            int ret = 0;
            ret = NATIVE_btComm2RenameFile(remoteFileOrg, remoteFileNew, timeout);
            return ret;
        }

        /***************
         * ファイル圧縮
         */
        public static int btComm2CompressFile(StringBuilder remoteFile, StringBuilder compressFile, bool overwrite, uint timeout)
        {
            int ret = 0;

            // overwrite has no MarshalAs, so it crosses as a four-byte Win32 BOOL; remoteFile and
            // compressFile are passed as the caller's own builders.
            ret = NATIVE_btComm2CompressFile(remoteFile, compressFile, overwrite, timeout);

            return ret;
        }

        /***************
         * ファイル解凍
         */
        public static int btComm2UnCompressFile(StringBuilder compressFile, StringBuilder outFileName, bool overwrite, uint timeout)
        {
            int ret = 0;

            // With a null buffer there is nothing to copy back, so null goes straight to the
            // native function.
            if (outFileName == null)
            {
                ret = NATIVE_btComm2UnCompressFile(compressFile, outFileName, overwrite, timeout);
            }
            else
            {
                // The native side writes into a private builder one character larger than the
                // caller's Capacity rather than into the caller's builder; a caller builder of
                // capacity 260 gives a private buffer of 261.
                StringBuilder outFileName_int = new StringBuilder("", outFileName.Capacity + 1);
                ret = NATIVE_btComm2UnCompressFile(compressFile, outFileName_int, overwrite, timeout);
                // Length = 0 discards the caller's old text before Insert puts the returned text
                // at the start. Insert grows the builder if needed. This runs whatever ret is, so
                // after a failed call the caller's previous contents are gone too.
                outFileName.Length = 0;
                outFileName.Insert(0, outFileName_int.ToString());
            }

            return ret;
        }

        /***************
         * ファイル送信(圧縮指定)
         */
        public static int btComm2PutFileCompress(StringBuilder localFile, StringBuilder remoteFile, uint timeout)
        {
            int ret = 0;
            // Same argument order and types as btComm2PutFile; only the native entry point
            // differs.
            ret = NATIVE_btComm2PutFileCompress(localFile, remoteFile, timeout);

            return ret;
        }

        /***************
         * ファイル受信(圧縮指定)
         */
        public static int btComm2GetFileCompress(StringBuilder remoteFile, StringBuilder localFile, uint timeout)
        {
            int ret = 0;
            // Same argument order and types as btComm2GetFile, remote file first; only the native
            // entry point differs.
            ret = NATIVE_btComm2GetFileCompress(remoteFile, localFile, timeout);

            return ret;
        }

        /***************
         * ポート指定
         */
        public static int btComm2SetPort(uint portNo)
        {
            int ret = 0;
            // portNo is passed unchecked; the value in effect can be read back through
            // btComm2GetPort.
            ret = NATIVE_btComm2SetPort(portNo);
            return ret;
        }

        /***************
         * ポート取得
         */
        public static int btComm2GetPort(ref uint portNo)
        {
            int ret = 0;
            // The native function writes the port number through the ref into the caller's
            // variable.
            ret = NATIVE_btComm2GetPort(ref portNo);
            return ret;
        }

        /***************
         * 処理キャンセル
         */
        public static int btComm2Cancel()
        {
            int ret = 0;
            // The btComm2 calls take no cancel key of their own, and this parameterless call is
            // the one cancel entry this class offers.
            ret = NATIVE_btComm2Cancel();
            return ret;
        }

        /***************
         * IPアドレス設定
         */
        public static int btSetHostIPaddr(StringBuilder ipAddr)
        {
            int ret = 0;
            // The setters hand the caller's builder over directly; only btGetHostIPaddr,
            // btGetNickname and btComm2UnCompressFile copy through a private buffer.
            ret = NATIVE_btSetHostIPaddr(ipAddr);
            return ret;
        }

        /***************
         * IPアドレス取得
         */
        public static int btGetHostIPaddr(StringBuilder ipAddr)
        {
            int ret = 0;

            // Same null and copy-back pattern as btComm2UnCompressFile: null goes straight
            // through, otherwise the address is read into a private builder and copied back.
            if (ipAddr == null)
            {
                ret = NATIVE_btGetHostIPaddr(ipAddr);
            }
            else
            {
                // The private builder gets the caller's Capacity plus one; a builder made with
                // capacity 15 gives the native side room for 16 characters.
                StringBuilder ipAddr_int = new StringBuilder("", ipAddr.Capacity + 1);
                ret = NATIVE_btGetHostIPaddr(ipAddr_int);
                ipAddr.Length = 0;
                // The caller's builder is cleared even when ret reports failure, so its earlier
                // contents never survive the call.
                ipAddr.Insert(0, ipAddr_int.ToString());
            }

            return ret;
        }

        /***************
         * ニックネーム設定
         */
        public static int btSetNickname(StringBuilder nickname)
        {
            int ret = 0;
            ret = NATIVE_btSetNickname(nickname);
            return ret;
        }

        /***************
         * ニックネーム取得
         */
        public static int btGetNickname(StringBuilder nickname)
        {
            int ret = 0;

            // A null builder is passed to the native function as is, since there is no caller
            // buffer to fill afterwards.
            if (nickname == null)
            {
                ret = NATIVE_btGetNickname(nickname);
            }
            else
            {
                // As with the IP address, the native side writes into a private builder sized
                // Capacity + 1; a capacity of 32 gives it 33.
                StringBuilder nickname_int = new StringBuilder("", nickname.Capacity + 1);
                ret = NATIVE_btGetNickname(nickname_int);
                nickname.Length = 0;
                // The nickname is copied back by clearing the caller's builder and inserting the
                // text at position 0, which replaces rather than appends.
                nickname.Insert(0, nickname_int.ToString());
            }

            return ret;
        }

        /***************
         * ネットワークリゾルバ接続
         */
        public static int btNIResolverRequest(uint adapter, StringBuilder server_ip, uint timeout)
        {
            int ret = 0;
            // server_ip goes across as the caller's own builder, without the private copy the
            // getters use; adapter and timeout are passed unchecked.
            ret = NATIVE_btNIResolverRequest(adapter, server_ip, timeout);
            return ret;
        }

        #endregion
    }
}
