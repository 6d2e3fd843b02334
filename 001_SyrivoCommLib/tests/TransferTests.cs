/*
 * Tests both file-transfer protocols, with the Far folder as the PC side. An inbox folder holds
 * the files waiting to be fetched, and puts, renames, compressed files and logs appear as files in
 * the Far folder. The second test also sets the device, port, host address and nickname that later
 * calls use.
 */
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Threading;
using Xunit;
using static Syrivo.CommLib.Tests.StandIn;

namespace Syrivo.CommLib.Tests
{
    public class TransferTests
    {
        /// <summary>
        /// Recreates inbox with one file for each name, whose content is that name. The 20 ms sleep
        /// gives each file a later write time, and listen is expected to return the file written
        /// first.
        /// </summary>
        static void Inbox(params string[] names)
        {
            // The recursive delete clears files left from earlier runs.
            if (Directory.Exists(Far("inbox"))) Directory.Delete(Far("inbox"), true);
            Directory.CreateDirectory(Far("inbox"));
            foreach (string name in names)
            {
                File.WriteAllText(Far("inbox/" + name), name);
                Thread.Sleep(20);
            }
        }

        [Fact]
        public void First_protocol_moves_files_to_and_from_the_pc()
        {
            Inbox("first.txt", "second.txt");
            // k1 is removed so that the first put below finds the folder missing.
            if (Directory.Exists(Far("k1"))) Directory.Delete(Far("k1"), true);
            var waiting = new StringBuilder(260);
            string local = LocalFile("k1 body");
            // The waiting file is named relative to Far, as "inbox/first.txt".
            Assert.Equal(0, KProtocol.btCommListen(1000, 0, waiting));
            Assert.Equal("inbox/first.txt", waiting.ToString());
            // The get overwrites the local temp file, so it now holds the text "first.txt".
            Assert.Equal(0, KProtocol.btCommGetFile(waiting, S(local), 1000, 0));
            Assert.Equal("first.txt", File.ReadAllText(local));
            // The second flag allows creating a missing folder (false gives NO_FOLDER). The first
            // flag allows replacing an existing file (false gives EXISTS).
            Assert.Equal(NO_FOLDER, KProtocol.btCommPutFile(S(local), S("k1/up.txt"), true, false, 1000, 0));
            Assert.Equal(0, KProtocol.btCommPutFile(S(local), S("k1/up.txt"), true, true, 1000, 0));
            Assert.Equal(EXISTS, KProtocol.btCommPutFile(S(local), S("k1/up.txt"), false, true, 1000, 0));
            Assert.Equal(0, KProtocol.btCommRenameFile(S("k1/up.txt"), S("k1/done.txt"), 1000, 0));
            // The content is "first.txt" because the get above overwrote local before it was put.
            Assert.Equal("first.txt", File.ReadAllText(Far("k1/done.txt")));
            Assert.Equal(0, KProtocol.btCommRemoveFile(S("k1/done.txt"), 1000, 0));
            Assert.Equal(NOT_FOUND, KProtocol.btCommRemoveFile(S("k1/done.txt"), 1000, 0));
            Assert.Equal(0, KProtocol.btCommDisconnect(1000, 0));
            // After disconnect, a get gives NOT_OPEN.
            Assert.Equal(NOT_OPEN, KProtocol.btCommGetFile(waiting, S(local), 1000, 0));
        }

        [Fact]
        public void Second_protocol_transfers_compresses_and_logs()
        {
            uint value = 0;
            var text = new StringBuilder(64);
            Assert.Equal(0, KProtocol2.btComm2SetDev(2));
            Assert.Equal(0, KProtocol2.btComm2GetDev(ref value));
            Assert.Equal(2u, value);
            Assert.Equal(0, KProtocol2.btComm2SetPort(8000));
            Assert.Equal(0, KProtocol2.btComm2GetPort(ref value));
            Assert.Equal(8000u, value);
            Assert.Equal(0, KProtocol2.btSetHostIPaddr(S("127.0.0.1")));
            Assert.Equal(0, KProtocol2.btGetHostIPaddr(text));
            Assert.Equal("127.0.0.1", text.ToString());
            Assert.Equal(0, KProtocol2.btSetNickname(S("handy")));
            Assert.Equal(0, KProtocol2.btGetNickname(text));
            Assert.Equal("handy", text.ToString());

            Inbox("order.csv");
            File.Delete(Far("k2b.txt"));
            Assert.Equal(0, KProtocol2.btComm2Listen(1000, text));
            Assert.Equal("inbox/order.csv", text.ToString());
            // local holds "k2 body " followed by 500 x characters, 508 characters in all.
            string local = LocalFile("k2 body " + new string('x', 500)), back = local + ".back";
            Assert.Equal(0, KProtocol2.btComm2PutFile(S(local), S("k2.txt"), 1000));
            Assert.Equal(0, KProtocol2.btComm2GetFile(S("k2.txt"), S(back), 1000));
            Assert.Equal(File.ReadAllText(local), File.ReadAllText(back));
            Assert.Equal(0, KProtocol2.btComm2RenameFile(S("k2.txt"), S("k2b.txt"), 1000));
            Assert.Equal(0, KProtocol2.btComm2CompressFile(S("k2b.txt"), S("k2b.txt.gz"), true, 1000));
            // The .gz file now exists, so compressing without overwrite gives EXISTS.
            Assert.Equal(EXISTS, KProtocol2.btComm2CompressFile(S("k2b.txt"), S("k2b.txt.gz"), false, 1000));
            // k2b.txt is removed so that the uncompress has to recreate it.
            Assert.Equal(0, KProtocol2.btComm2RemoveFile(S("k2b.txt"), 1000));
            var unpacked = new StringBuilder("ignored", 260);
            Assert.Equal(0, KProtocol2.btComm2UnCompressFile(S("k2b.txt.gz"), unpacked, true, 1000));
            // The builder's "ignored" text is replaced with the output name, which is the archive
            // name without ".gz".
            Assert.Equal("k2b.txt", unpacked.ToString());
            Assert.Equal(File.ReadAllText(local), File.ReadAllText(Far("k2b.txt")));

            Assert.Equal(0, KProtocol2.btComm2PutFileCompress(S(local), S("k2c.gz"), 1000));
            // The far-side file is checked as real gzip data by reading it back through
            // GZipStream.
            using (var gz = new GZipStream(File.OpenRead(Far("k2c.gz")), CompressionMode.Decompress))
                Assert.Equal(File.ReadAllText(local), new StreamReader(gz).ReadToEnd());
            // back is deleted so that GetFileCompress has to recreate it.
            File.Delete(back);
            Assert.Equal(0, KProtocol2.btComm2GetFileCompress(S("k2c.gz"), S(back), 1000));
            Assert.Equal(File.ReadAllText(local), File.ReadAllText(back));

            File.Delete(Far("resolver.txt"));
            // Text that is not an address gives PARAM.
            Assert.Equal(PARAM, KProtocol2.btNIResolverRequest(0, S("no address"), 1000));
            Assert.Equal(0, KProtocol2.btNIResolverRequest(0, S("127.0.0.1"), 1000));
            // The resolver line holds the address, the 0 argument and the nickname "handy" set
            // above.
            Assert.Equal("127.0.0.1 0 handy\n", File.ReadAllText(Far("resolver.txt")));
            Assert.Equal(0, KProtocol2.btComm2PutLogFiles(1000));
            // The log lists the functions that were called, including the compressed put.
            Assert.Contains("btComm2PutFileCompress\n", File.ReadAllText(Far("btUnifyLib.log")));
            Assert.Equal(0, KProtocol2.btComm2Cancel());
            // After cancel there is no link, so disconnect gives NOT_OPEN until a new connect.
            Assert.Equal(NOT_OPEN, KProtocol2.btComm2Disconnect(1000));
            Assert.Equal(0, KProtocol2.btComm2Connect(1000));
            Assert.Equal(0, KProtocol2.btComm2Disconnect(1000));
        }
    }
}
