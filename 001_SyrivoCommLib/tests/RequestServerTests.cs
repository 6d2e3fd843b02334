/*
 * Tests the request-server manager. Its settings are set and read back, SQL statements run with
 * their results read through separate calls, and file and user-data requests move files between
 * local temp files and folders under Far. Remote paths given to the calls are relative to the Far
 * folder, as the File.ReadAllText checks show.
 */
using System.IO;
using System.Text;
using Syrivo.LibDef;
using Xunit;
using static Syrivo.CommLib.Tests.StandIn;

namespace Syrivo.CommLib.Tests
{
    public class RequestServerTests
    {
        [Fact]
        public void Settings_read_back_what_was_set()
        {
            int enable = 0, sync = 0;
            uint value = 0;
            var text = new StringBuilder(64);
            Assert.Equal(0, RQMgr.btRQSetEnable(1, 30));
            Assert.Equal(0, RQMgr.btRQGetEnable(ref enable, ref sync));
            Assert.Equal((1, 30), (enable, sync));
            Assert.Equal(0, RQMgr.btRQSetTimeout(12));
            Assert.Equal(0, RQMgr.btRQGetTimeout(ref value));
            Assert.Equal(12u, value);
            Assert.Equal(0, RQMgr.btRQSetFileTimeout(34));
            Assert.Equal(0, RQMgr.btRQGetFileTimeout(ref value));
            Assert.Equal(34u, value);
            Assert.Equal(0, RQMgr.btRQSetPort(9100));
            Assert.Equal(0, RQMgr.btRQGetPort(ref value));
            Assert.Equal(9100u, value);
            // S builds each input with a capacity of 260.
            Assert.Equal(0, RQMgr.btSetHostIPaddr(S("127.0.0.1")));
            Assert.Equal(0, RQMgr.btGetHostIPaddr(text));
            Assert.Equal("127.0.0.1", text.ToString());
            Assert.Equal(0, RQMgr.btRQSetOption(3, 1, S("DSN=stock")));
            // The option is set with the keys 3 and 1 but read with 3, 0 and 1, and that read is
            // expected to return the same text.
            Assert.Equal(0, RQMgr.btRQGetOption(3, 0, 1, text));
            Assert.Equal("DSN=stock", text.ToString());
        }

        [Fact]
        public void Database_runs_sql_and_gives_its_first_row()
        {
            File.Delete(Far("rq.db"));
            var info = new BT_RQ_DBINFO();
            var prop = new BT_RQ_DBPROP();
            uint fields = 0;
            int result = -1;
            var row = new StringBuilder(64);
            // Both structs are empty, so these calls only check storage by key: the key pair (1,
            // 2) is found after it is set, and (1, 3) is not.
            Assert.Equal(0, RQMgr.btRQDBSetInfo(info));
            Assert.Equal(0, RQMgr.btRQDBGetInfo(ref info));
            Assert.Equal(0, RQMgr.btRQDBSetPropData(1, 2, prop));
            Assert.Equal(0, RQMgr.btRQDBGetPropData(1, 2, ref prop));
            Assert.Equal(NOT_FOUND, RQMgr.btRQDBGetPropData(1, 3, ref prop));

            // Two statements go in one call, and GetResult then reports 0.
            Assert.Equal(0, RQMgr.btRQDBExecSQL(S("CREATE TABLE stock(code TEXT, qty INT); INSERT INTO stock VALUES('A1', 5)")));
            Assert.Equal(0, RQMgr.btRQDBGetResult(ref result));
            Assert.Equal(0, result);
            Assert.Equal(0, RQMgr.btRQDBExecSQL(S("SELECT code, qty FROM stock")));
            Assert.Equal(0, RQMgr.btRQDBGetResultFieldNum(ref fields));
            Assert.Equal(0, RQMgr.btRQGetLastData(row));
            // GetLastData joins the first row's columns with a comma, so code A1 and qty 5 become
            // "A1,5" across 2 fields.
            Assert.Equal((2u, "A1,5"), (fields, row.ToString()));

            Assert.Equal(0, RQMgr.btRQDBExecSQL(S("INSERT INTO stock VALUES('B2', 1)")));
            // The B2 insert runs once through ExecSQL, then Retry and DBExec(0) each run it again,
            // so the count below is 3.
            Assert.Equal(0, RQMgr.btRQRetry());
            Assert.Equal(0, RQMgr.btRQDBExec(0));
            Assert.Equal(0, RQMgr.btRQDBExecSQL(S("SELECT count(*) FROM stock WHERE code = 'B2'")));
            Assert.Equal(0, RQMgr.btRQGetLastData(row));
            Assert.Equal("3", row.ToString());

            // ExecSQL still returns 0 for a missing table. The failure shows only as a non-zero
            // result.
            Assert.Equal(0, RQMgr.btRQDBExecSQL(S("SELECT * FROM missing")));
            Assert.Equal(0, RQMgr.btRQDBGetResult(ref result));
            Assert.NotEqual(0, result);
        }

        [Fact]
        public void File_access_reads_and_writes_from_the_current_position()
        {
            // The folder must exist because the file path set below is relative to Far.
            Directory.CreateDirectory(Far("rq"));
            File.Delete(Far("rq/f.txt"));
            var path = new StringBuilder(64);
            var name = new StringBuilder(64);
            var text = new StringBuilder(64);
            uint pos = 0;
            int result = -1;
            Assert.Equal(0, RQMgr.btRQFileSetPath(S("rq"), S("f.txt")));
            Assert.Equal(0, RQMgr.btRQFileGetPath(path, name));
            Assert.Equal(("rq", "f.txt"), (path.ToString(), name.ToString()));
            Assert.Equal(0, RQMgr.btRQFilePuts(S("line1"), 1));
            Assert.Equal(0, RQMgr.btRQFileWrite(S("tail"), 0));
            // Puts with 1 ended "line1" with CR LF, and Write with 0 added "tail" with no line
            // end.
            Assert.Equal("line1\r\ntail", File.ReadAllText(Far("rq/f.txt")));
            Assert.Equal(0, RQMgr.btRQFileSetCurPos(0));
            // After rewinding to 0, Gets returns the line without its CR LF.
            Assert.Equal(0, RQMgr.btRQFileGets(64, text));
            Assert.Equal("line1", text.ToString());
            Assert.Equal(0, RQMgr.btRQFileGetCurPos(ref pos));
            // The position moves past the line end: 5 characters plus the 2 bytes of CR LF give 7.
            Assert.Equal(7u, pos);
            Assert.Equal(0, RQMgr.btRQFileRead(3, text));
            // Read(3) takes exactly three characters from position 7, giving "tai".
            Assert.Equal("tai", text.ToString());

            string local = LocalFile("whole"), back = local + ".back";
            Assert.Equal(0, RQMgr.btRQFilePutFile(S(local), S("whole.txt")));
            // The put lands in rq because the path set above still applies.
            Assert.Equal("whole", File.ReadAllText(Far("rq/whole.txt")));
            Assert.Equal(0, RQMgr.btRQFileGetFile(S("whole.txt"), S(back)));
            Assert.Equal("whole", File.ReadAllText(back));
            Assert.Equal(NOT_FOUND, RQMgr.btRQFileGetFile(S("none.txt"), S(back)));
            // The failed get leaves NOT_FOUND to be read back, even though FileGetResult itself
            // returns 0.
            Assert.Equal(0, RQMgr.btRQFileGetResult(ref result));
            Assert.Equal(NOT_FOUND, result);
        }

        [Fact]
        public void User_request_puts_its_file_on_the_server()
        {
            Directory.CreateDirectory(Far("ud"));
            File.Delete(Far("ud/sent.txt"));
            uint id = 0;
            int result = -1;
            var path = new StringBuilder(64);
            var name = new StringBuilder(64);
            // The capacity of 260 leaves room for a full temp-file path.
            var file = new StringBuilder(260);
            string local = LocalFile("user data");
            Assert.Equal(0, RQMgr.btRQUDSetID(7));
            Assert.Equal(0, RQMgr.btRQUDGetID(ref id));
            Assert.Equal(7u, id);
            Assert.Equal(0, RQMgr.btRQUDSetPath(S("ud"), S("sent.txt")));
            Assert.Equal(0, RQMgr.btRQUDGetPath(path, name));
            Assert.Equal(("ud", "sent.txt"), (path.ToString(), name.ToString()));
            Assert.Equal(0, RQMgr.btRQUDSetFileInfo(S(local)));
            Assert.Equal(0, RQMgr.btRQUDGetFileInfo(file));
            Assert.Equal(local, file.ToString());
            // Exec copies the file named by SetFileInfo to the folder and name from SetPath, which
            // is ud/sent.txt.
            Assert.Equal(0, RQMgr.btRQUDExec());
            Assert.Equal(0, RQMgr.btRQUDGetResult(ref result));
            Assert.Equal(0, result);
            Assert.Equal("user data", File.ReadAllText(Far("ud/sent.txt")));
        }
    }
}
