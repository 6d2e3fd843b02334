/*
 * Stand-in for the terminal's btUnifyLib.dll (KProtocol2 file transfer and the
 * request server RQMgr), built as libbtUnifyLib.dll.so. Not the terminal's code:
 * the PC and the request server are played by the stand-in folder (BT_STANDIN_DIR):
 * files under it, waiting files in its "inbox", the database in its SQLite file rq.db.
 * Each call is logged; btComm2PutLogFiles puts that log there as btUnifyLib.log.
 */
#define _GNU_SOURCE
#include "btstub.h"

#include <arpa/inet.h>
#include <sqlite3.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <zlib.h>

enum { KV_OPTION, KV_DBINFO, KV_DBPROP };

static char *call_log;
static size_t call_log_len;

#define CALL() log_call(__func__)

static void log_call(const char *name)
{
    size_t n = strlen(name);
    char *grown = realloc(call_log, call_log_len + n + 2);
    if (!grown) return;
    call_log = grown;
    memcpy(call_log + call_log_len, name, n);
    call_log[call_log_len + n] = '\n';
    call_log_len += n + 1;
}

/* A kept string value: set copies, get writes it back. */
static int set16(wchar16 **slot, const wchar16 *value)
{
    if (!value) return BT_ERR_PARAM;
    size_t n = (len16(value) + 1) * sizeof(wchar16);
    free(*slot);
    *slot = malloc(n);
    memcpy(*slot, value, n);
    return BT_OK;
}

static int get16(wchar16 *const *slot, wchar16 *out)
{
    if (!out) return BT_ERR_PARAM;
    if (*slot) memcpy(out, *slot, (len16(*slot) + 1) * sizeof(wchar16)); else *out = 0;
    return BT_OK;
}

/* A kept path and name pair. */
static int set_pair(wchar16 **dir, wchar16 **name, const wchar16 *path, const wchar16 *file)
{
    if (!path || !file) return BT_ERR_PARAM;
    set16(dir, path);
    return set16(name, file);
}

static int get_pair(wchar16 *const *dir, wchar16 *const *name, wchar16 *path, wchar16 *file)
{
    if (!path || !file) return BT_ERR_PARAM;
    get16(dir, path);
    return get16(name, file);
}

static int get32(uint32_t value, uint32_t *out)
{
    if (!out) return BT_ERR_PARAM;
    *out = value;
    return BT_OK;
}

/* ---------------- KProtocol2 ---------------- */

static uint32_t comm2_dev, comm2_port;
static wchar16 *host_ip, *nickname;
static int comm2_session;

EXPORT int btComm2SetDev(uint32_t route) { CALL(); comm2_dev = route; return BT_OK; }
EXPORT int btComm2GetDev(uint32_t *route) { CALL(); return get32(comm2_dev, route); }
EXPORT int btComm2SetPort(uint32_t portNo) { CALL(); comm2_port = portNo; return BT_OK; }
EXPORT int btComm2GetPort(uint32_t *portNo) { CALL(); return get32(comm2_port, portNo); }
EXPORT int btSetHostIPaddr(wchar16 *ipAddr) { CALL(); return set16(&host_ip, ipAddr); }
EXPORT int btGetHostIPaddr(wchar16 *ipAddr) { CALL(); return get16(&host_ip, ipAddr); }
EXPORT int btSetNickname(wchar16 *name) { CALL(); return set16(&nickname, name); }
EXPORT int btGetNickname(wchar16 *name) { CALL(); return get16(&nickname, name); }

/* Opens the session and hands back the oldest file waiting in the inbox. */
EXPORT int btComm2Listen(uint32_t timeout, wchar16 *filename)
{
    CALL();
    (void)timeout;
    int ret = oldest_in_inbox(filename);
    if (ret == BT_OK) comm2_session = 1;
    return ret;
}

EXPORT int btComm2Connect(uint32_t timeout) { CALL(); (void)timeout; comm2_session = 1; return BT_OK; }

EXPORT int btComm2Disconnect(uint32_t timeout) { CALL(); (void)timeout; return shut(&comm2_session); }
EXPORT int btComm2Cancel(void) { CALL(); return shut(&comm2_session); }

EXPORT int btComm2PutFile(wchar16 *localFile, wchar16 *remoteFile, uint32_t timeout)
{
    CALL();
    (void)timeout;
    return comm2_session ? far_put(NULL, localFile, remoteFile, 1, 0) : BT_ERR_NOT_OPEN;
}

EXPORT int btComm2GetFile(wchar16 *remoteFile, wchar16 *localFile, uint32_t timeout)
{
    CALL();
    (void)timeout;
    return comm2_session ? far_get(NULL, remoteFile, localFile) : BT_ERR_NOT_OPEN;
}

EXPORT int btComm2RemoveFile(wchar16 *remoteFile, uint32_t timeout)
{
    CALL();
    (void)timeout;
    return comm2_session ? far_remove(NULL, remoteFile) : BT_ERR_NOT_OPEN;
}

EXPORT int btComm2RenameFile(wchar16 *remoteFileOrg, wchar16 *remoteFileNew, uint32_t timeout)
{
    CALL();
    (void)timeout;
    return comm2_session ? far_rename(NULL, remoteFileOrg, remoteFileNew) : BT_ERR_NOT_OPEN;
}

EXPORT int btComm2PutLogFiles(uint32_t timeout)
{
    CALL();
    (void)timeout;
    if (!comm2_session) return BT_ERR_NOT_OPEN;
    return write_far("btUnifyLib.log", "wb", call_log, call_log_len);
}

/* gzip (pack) or gunzip (unpack) src into dst through zlib. */
static int zip_file(const char *src, const char *dst, int pack)
{
    if (!file_exists(src)) return BT_ERR_NOT_FOUND;
    if (!folder_of_exists(dst)) return BT_ERR_NO_FOLDER;
    char buf[8192];
    int n;
    if (pack) {
        FILE *in = fopen(src, "rb");
        gzFile out = gzopen(dst, "wb");
        while (in && out && (n = (int)fread(buf, 1, sizeof buf, in)) > 0) gzwrite(out, buf, n);
        if (in) fclose(in);
        if (out) gzclose(out);
    } else {
        gzFile in = gzopen(src, "rb");
        FILE *out = fopen(dst, "wb");
        while (in && out && (n = gzread(in, buf, sizeof buf)) > 0) fwrite(buf, 1, n, out);
        if (in) gzclose(in);
        if (out) fclose(out);
    }
    return BT_OK;
}

/* Both files on the far side. */
static int far_zip(const wchar16 *from, const wchar16 *to, int overwrite, int pack)
{
    if (!from || !to) return BT_ERR_PARAM;
    if (!comm2_session) return BT_ERR_NOT_OPEN;
    char *a = far_name(NULL, from), *b = far_name(NULL, to);
    int ret = file_exists(b) && !overwrite ? BT_ERR_EXISTS : zip_file(a, b, pack);
    free(a); free(b);
    return ret;
}

EXPORT int btComm2CompressFile(wchar16 *remoteFile, wchar16 *compressFile, int32_t overwrite, uint32_t timeout)
{
    CALL();
    (void)timeout;
    return far_zip(remoteFile, compressFile, overwrite, 1);
}

/* Unpacks x.gz into x (any other name into name.out) and hands that name back in outFileName. */
EXPORT int btComm2UnCompressFile(wchar16 *compressFile, wchar16 *outFileName, int32_t overwrite, uint32_t timeout)
{
    CALL();
    (void)timeout;
    if (!compressFile || !outFileName) return BT_ERR_PARAM;
    char *name = u8(compressFile), *out;
    size_t n = strlen(name);
    if (n > 3 && strcmp(name + n - 3, ".gz") == 0) out = strndup(name, n - 3);
    else if (asprintf(&out, "%s.out", name) < 0) out = NULL;
    to16(outFileName, n + 5, out);
    free(name); free(out);
    return far_zip(compressFile, outFileName, overwrite, 0);
}

/* The file travels compressed: put stores it gzipped on the far side, get unpacks it. */
EXPORT int btComm2PutFileCompress(wchar16 *localFile, wchar16 *remoteFile, uint32_t timeout)
{
    CALL();
    (void)timeout;
    if (!localFile || !remoteFile) return BT_ERR_PARAM;
    if (!comm2_session) return BT_ERR_NOT_OPEN;
    char *a = local_path(localFile), *b = far_name(NULL, remoteFile);
    int ret = zip_file(a, b, 1);
    free(a); free(b);
    return ret;
}

EXPORT int btComm2GetFileCompress(wchar16 *remoteFile, wchar16 *localFile, uint32_t timeout)
{
    CALL();
    (void)timeout;
    if (!localFile || !remoteFile) return BT_ERR_PARAM;
    if (!comm2_session) return BT_ERR_NOT_OPEN;
    char *a = far_name(NULL, remoteFile), *b = local_path(localFile);
    int ret = zip_file(a, b, 0);
    free(a); free(b);
    return ret;
}

/* Registers this terminal's nickname with the resolver at server_ip: a line "server_ip adapter nickname" in resolver.txt. */
EXPORT int btNIResolverRequest(uint32_t adapter, wchar16 *server_ip, uint32_t timeout)
{
    CALL();
    (void)timeout;
    struct in_addr addr;
    char *ip = u8(server_ip), *nick = nickname ? u8(nickname) : strdup(""), *line;
    int ret = BT_ERR_PARAM, n;
    if (ip && inet_pton(AF_INET, ip, &addr) == 1 && (n = asprintf(&line, "%s %u %s\n", ip, adapter, nick)) >= 0) {
        ret = write_far("resolver.txt", "ab", line, n);
        free(line);
    }
    free(ip); free(nick);
    return ret;
}

/* ---------------- RQMgr: settings ---------------- */

static int32_t rq_enable, rq_synctime;
static uint32_t rq_timeout, rq_file_timeout, rq_port;

EXPORT int btRQSetEnable(int32_t enable, int32_t synctime) { CALL(); rq_enable = enable; rq_synctime = synctime; return BT_OK; }

EXPORT int btRQGetEnable(int32_t *enable, int32_t *synctime)
{
    CALL();
    if (!enable || !synctime) return BT_ERR_PARAM;
    *enable = rq_enable; *synctime = rq_synctime;
    return BT_OK;
}

EXPORT int btRQSetTimeout(uint32_t timeout) { CALL(); rq_timeout = timeout; return BT_OK; }
EXPORT int btRQGetTimeout(uint32_t *timeout) { CALL(); return get32(rq_timeout, timeout); }
EXPORT int btRQSetFileTimeout(uint32_t timeout) { CALL(); rq_file_timeout = timeout; return BT_OK; }
EXPORT int btRQGetFileTimeout(uint32_t *timeout) { CALL(); return get32(rq_file_timeout, timeout); }
EXPORT int btRQSetPort(uint32_t portNo) { CALL(); rq_port = portNo; return BT_OK; }
EXPORT int btRQGetPort(uint32_t *portNo) { CALL(); return get32(rq_port, portNo); }

/* Options are kept by type and index. */
EXPORT int btRQSetOption(uint32_t type, uint32_t index, wchar16 *data)
{
    CALL();
    if (!data) return BT_ERR_PARAM;
    return kv_set(KV_OPTION, type, index, data, (len16(data) + 1) * sizeof(wchar16));
}

EXPORT int btRQGetOption(uint32_t type, uint32_t memkind, uint32_t index, wchar16 *data)
{
    CALL();
    (void)memkind;
    return kv_get(KV_OPTION, type, index, data, 1024);
}

/* ---------------- RQMgr: database ---------------- */

/* BT_RQ_DBINFO and BT_RQ_DBPROP hold no fields: they marshal as one byte. */
EXPORT int btRQDBSetInfo(unsigned char *info) { CALL(); return kv_set(KV_DBINFO, 0, 0, info, 1); }
EXPORT int btRQDBGetInfo(unsigned char *info) { CALL(); return kv_get(KV_DBINFO, 0, 0, info, 1); }
EXPORT int btRQDBSetPropData(uint32_t meminfo, uint32_t dataindex, unsigned char *prop) { CALL(); return kv_set(KV_DBPROP, meminfo, dataindex, prop, 1); }
EXPORT int btRQDBGetPropData(uint32_t meminfo, uint32_t dataindex, unsigned char *prop) { CALL(); return kv_get(KV_DBPROP, meminfo, dataindex, prop, 1); }

static char *db_sql, *db_row;
static int32_t db_result = -1;
static uint32_t db_fields;

/* Runs the last SQL on rq.db; keeps SQLite's outcome, the column count and the first row. */
static int db_run(void)
{
    if (!db_sql) return BT_ERR_NOT_FOUND;
    char *path = far_path(NULL, "rq.db");
    const char *rest = db_sql;
    sqlite3 *db;
    free(db_row);
    db_row = strdup("");
    db_fields = 0;
    db_result = sqlite3_open(path, &db);
    free(path);
    while (db_result == SQLITE_OK && *rest) {
        sqlite3_stmt *st = NULL;
        db_result = sqlite3_prepare_v2(db, rest, -1, &st, &rest);
        if (!st) break;
        int rc, first = 1, cols = sqlite3_column_count(st);
        if (cols) {
            db_fields = cols;
            db_row[0] = 0;
        }
        while ((rc = sqlite3_step(st)) == SQLITE_ROW)
            for (int i = 0; first && i < cols; i++) {
                const char *v = (const char *)sqlite3_column_text(st, i);
                char *joined;
                if (asprintf(&joined, "%s%s%s", db_row, i ? "," : "", v ? v : "") < 0) break;
                free(db_row);
                db_row = joined;
                first = i < cols - 1;
            }
        db_result = rc == SQLITE_DONE ? SQLITE_OK : rc;
        sqlite3_finalize(st);
    }
    sqlite3_close(db);
    return BT_OK;
}

/* The request is carried out; SQLite's outcome comes from btRQDBGetResult. */
EXPORT int btRQDBExecSQL(wchar16 *sql)
{
    CALL();
    if (!sql) return BT_ERR_PARAM;
    free(db_sql);
    db_sql = u8(sql);
    return db_run();
}

EXPORT int btRQDBExec(uint32_t request) { CALL(); (void)request; return db_run(); }
EXPORT int btRQRetry(void) { CALL(); return db_run(); }

EXPORT int btRQDBGetResult(int32_t *result)
{
    CALL();
    if (!result) return BT_ERR_PARAM;
    *result = db_result;
    return BT_OK;
}

EXPORT int btRQDBGetResultFieldNum(uint32_t *num) { CALL(); return get32(db_fields, num); }

EXPORT int btRQGetLastData(wchar16 *data)
{
    CALL();
    if (!data) return BT_ERR_PARAM;
    to16(data, db_row ? strlen(db_row) + 1 : 1, db_row ? db_row : "");
    return BT_OK;
}

/* ---------------- RQMgr: file access ---------------- */

static wchar16 *file_dir, *file_name, *ud_dir, *ud_name, *ud_local;
static uint32_t file_pos, ud_id;
static int32_t file_result = -1, ud_result = -1;

EXPORT int btRQFileSetPath(wchar16 *path, wchar16 *name)
{
    CALL();
    file_pos = 0;
    return set_pair(&file_dir, &file_name, path, name);
}

EXPORT int btRQFileGetPath(wchar16 *path, wchar16 *name) { CALL(); return get_pair(&file_dir, &file_name, path, name); }

EXPORT int btRQFileSetCurPos(uint32_t pos) { CALL(); file_pos = pos; return BT_OK; }
EXPORT int btRQFileGetCurPos(uint32_t *pos) { CALL(); return get32(file_pos, pos); }

EXPORT int btRQFileGetResult(int32_t *result)
{
    CALL();
    if (!result) return BT_ERR_PARAM;
    *result = file_result;
    return BT_OK;
}

static int file_done(int ret)
{
    return file_result = ret;
}

/* The file at path and name under the stand-in folder, opened at the current position. */
static FILE *file_open(int write, int *ret)
{
    char *dir = file_dir ? u8(file_dir) : strdup(""), *path = file_name ? far_name(dir, file_name) : NULL;
    FILE *f = NULL;
    *ret = !path ? BT_ERR_NOT_FOUND : !folder_of_exists(path) ? BT_ERR_NO_FOLDER : BT_OK;
    if (*ret == BT_OK && !(f = fopen(path, "r+b")) && !(write && (f = fopen(path, "w+b")))) *ret = BT_ERR_NOT_FOUND;
    if (f) fseek(f, file_pos, SEEK_SET);
    free(dir); free(path);
    return f;
}

/* Reads up to len bytes from the current position; a line read stops after LF, without CR LF. */
static int file_read(uint32_t len, wchar16 *str, int line)
{
    int ret;
    if (!str) return file_done(BT_ERR_PARAM);
    FILE *f = file_open(0, &ret);
    if (!f) return file_done(ret);
    char *buf = calloc(len + 1, 1);
    uint32_t n = 0;
    int c;
    while (n < len && (c = fgetc(f)) != EOF) {
        file_pos++;
        if (line && c == '\n') break;
        buf[n++] = (char)c;
    }
    if (line && n && buf[n - 1] == '\r') buf[--n] = 0;
    to16(str, n + 1, buf);
    free(buf);
    fclose(f);
    return file_done(BT_OK);
}

static int file_write(const wchar16 *str, int crlf)
{
    int ret;
    if (!str) return file_done(BT_ERR_PARAM);
    FILE *f = file_open(1, &ret);
    if (!f) return file_done(ret);
    char *text = u8(str);
    fputs(text, f);
    if (crlf) fputs("\r\n", f);
    file_pos = (uint32_t)ftell(f);
    free(text);
    fclose(f);
    return file_done(BT_OK);
}

EXPORT int btRQFileGets(uint32_t len, wchar16 *str) { CALL(); return file_read(len, str, 1); }
EXPORT int btRQFileRead(uint32_t len, wchar16 *str) { CALL(); return file_read(len, str, 0); }
EXPORT int btRQFilePuts(wchar16 *str, uint32_t mode) { CALL(); return file_write(str, mode == 1); }
EXPORT int btRQFileWrite(wchar16 *str, uint32_t mode) { CALL(); (void)mode; return file_write(str, 0); }

/* Whole files, named on the far side within the path set by btRQFileSetPath. */
EXPORT int btRQFileGetFile(wchar16 *remoteFile, wchar16 *localFile)
{
    CALL();
    char *dir = file_dir ? u8(file_dir) : NULL;
    int ret = far_get(dir, remoteFile, localFile);
    free(dir);
    return file_done(ret);
}

EXPORT int btRQFilePutFile(wchar16 *localFile, wchar16 *remoteFile)
{
    CALL();
    char *dir = file_dir ? u8(file_dir) : NULL;
    int ret = far_put(dir, localFile, remoteFile, 1, 0);
    free(dir);
    return file_done(ret);
}

/* ---------------- RQMgr: user request ---------------- */

EXPORT int btRQUDSetID(uint32_t id) { CALL(); ud_id = id; return BT_OK; }
EXPORT int btRQUDGetID(uint32_t *id) { CALL(); return get32(ud_id, id); }

EXPORT int btRQUDSetPath(wchar16 *path, wchar16 *name) { CALL(); return set_pair(&ud_dir, &ud_name, path, name); }
EXPORT int btRQUDGetPath(wchar16 *path, wchar16 *name) { CALL(); return get_pair(&ud_dir, &ud_name, path, name); }

EXPORT int btRQUDSetFileInfo(wchar16 *localFile) { CALL(); return set16(&ud_local, localFile); }
EXPORT int btRQUDGetFileInfo(wchar16 *localFile) { CALL(); return get16(&ud_local, localFile); }

/* Puts the file named by btRQUDSetFileInfo at path and name on the far side. */
EXPORT int btRQUDExec(void)
{
    CALL();
    char *dir = ud_dir ? u8(ud_dir) : NULL;
    ud_result = ud_local && ud_name ? far_put(dir, ud_local, ud_name, 1, 0) : BT_ERR_NOT_FOUND;
    free(dir);
    return ud_result;
}

EXPORT int btRQUDGetResult(int32_t *result)
{
    CALL();
    if (!result) return BT_ERR_PARAM;
    *result = ud_result;
    return BT_OK;
}
