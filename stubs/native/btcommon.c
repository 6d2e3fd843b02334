/*
 * Stand-in for the terminal's native libraries: helpers shared by btCommLib and
 * btUnifyLib (strings, kept values, files of the stand-in folder, this machine's MAC).
 */
#define _GNU_SOURCE
#include "btstub.h"

#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

size_t len16(const wchar16 *s)
{
    size_t n = 0;
    while (s[n]) n++;
    return n;
}

char *u8(const wchar16 *s)
{
    if (!s) return NULL;
    size_t n = len16(s);
    char *out = malloc(n * 3 + 1), *p = out;
    for (size_t i = 0; i < n; i++) {
        uint32_t c = s[i];
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < n) c = 0x10000 + ((c - 0xD800) << 10) + (s[++i] - 0xDC00);
        if (c < 0x80) *p++ = (char)c;
        else if (c < 0x800) { *p++ = (char)(0xC0 | c >> 6); *p++ = (char)(0x80 | (c & 0x3F)); }
        else if (c < 0x10000) { *p++ = (char)(0xE0 | c >> 12); *p++ = (char)(0x80 | ((c >> 6) & 0x3F)); *p++ = (char)(0x80 | (c & 0x3F)); }
        else { *p++ = (char)(0xF0 | c >> 18); *p++ = (char)(0x80 | ((c >> 12) & 0x3F)); *p++ = (char)(0x80 | ((c >> 6) & 0x3F)); *p++ = (char)(0x80 | (c & 0x3F)); }
    }
    *p = 0;
    return out;
}

void to16(wchar16 *dst, size_t room, const char *src)
{
    const unsigned char *s = (const unsigned char *)src;
    size_t n = 0;
    while (*s && n + 1 < room) {
        uint32_t c = *s++;
        if (c >= 0xF0) { c = (c & 0x07) << 18; c |= (*s++ & 0x3F) << 12; c |= (*s++ & 0x3F) << 6; c |= *s++ & 0x3F; }
        else if (c >= 0xE0) { c = (c & 0x0F) << 12; c |= (*s++ & 0x3F) << 6; c |= *s++ & 0x3F; }
        else if (c >= 0xC0) { c = (c & 0x1F) << 6; c |= *s++ & 0x3F; }
        if (c >= 0x10000) {
            if (n + 2 >= room) break;
            c -= 0x10000;
            dst[n++] = (wchar16)(0xD800 + (c >> 10));
            c = 0xDC00 + (c & 0x3FF);
        }
        dst[n++] = (wchar16)c;
    }
    dst[n] = 0;
}

int shut(int *flag)
{
    if (!*flag) return BT_ERR_NOT_OPEN;
    *flag = 0;
    return BT_OK;
}

/* ---- kept values ---- */

typedef struct { int group; uint32_t a, b; size_t size; unsigned char value[1024]; } kv_entry;
static kv_entry kv_table[512];
static int kv_count;

static kv_entry *kv_find(int group, uint32_t a, uint32_t b)
{
    for (int i = 0; i < kv_count; i++)
        if (kv_table[i].group == group && kv_table[i].a == a && kv_table[i].b == b) return &kv_table[i];
    return NULL;
}

int kv_set(int group, uint32_t a, uint32_t b, const void *value, size_t size)
{
    if (!value) return BT_ERR_PARAM;
    kv_entry *e = kv_find(group, a, b);
    if (size > sizeof e->value) return BT_ERR_INDEX;
    if (!e) {
        if (kv_count == (int)(sizeof kv_table / sizeof kv_table[0])) return BT_ERR_INDEX;
        e = &kv_table[kv_count++];
        e->group = group; e->a = a; e->b = b;
    }
    e->size = size;
    memcpy(e->value, value, e->size);
    return BT_OK;
}

int kv_get(int group, uint32_t a, uint32_t b, void *value, size_t size)
{
    if (!value) return BT_ERR_PARAM;
    kv_entry *e = kv_find(group, a, b);
    if (!e) return BT_ERR_NOT_FOUND;
    memcpy(value, e->value, size < e->size ? size : e->size);
    return BT_OK;
}

/* ---- files ---- */

static void slashes(char *p)
{
    for (; *p; p++) if (*p == '\\') *p = '/';
}

char *far_path(const char *dir, const char *name)
{
    const char *root = getenv("BT_STANDIN_DIR");
    char *out;
    if (!root || !*root) root = ".";
    if (!dir) dir = "";
    while (*name == '/' || *name == '\\') name++;
    if (asprintf(&out, "%s/%s/%s", root, dir, name) < 0) return NULL;
    slashes(out);
    return out;
}

char *local_path(const wchar16 *name)
{
    char *p = u8(name);
    if (p) slashes(p);
    return p;
}

int file_exists(const char *path)
{
    struct stat st;
    return stat(path, &st) == 0 && S_ISREG(st.st_mode);
}

int folder_of_exists(const char *path)
{
    char *copy = strdup(path), *slash = strrchr(copy, '/');
    struct stat st;
    int ok = !slash || (*slash = 0, stat(*copy ? copy : "/", &st) == 0 && S_ISDIR(st.st_mode));
    free(copy);
    return ok;
}

int make_folders_for(const char *path)
{
    char *copy = strdup(path);
    for (char *p = copy + 1; *p; p++)
        if (*p == '/') { *p = 0; mkdir(copy, 0777); *p = '/'; }
    free(copy);
    return folder_of_exists(path) ? BT_OK : BT_ERR_NO_FOLDER;
}

int copy_file(const char *src, const char *dst)
{
    if (!file_exists(src)) return BT_ERR_NOT_FOUND;
    if (!folder_of_exists(dst)) return BT_ERR_NO_FOLDER;
    FILE *in = fopen(src, "rb"), *out = fopen(dst, "wb");
    char buf[8192];
    size_t n;
    while (in && out && (n = fread(buf, 1, sizeof buf, in)) > 0) fwrite(buf, 1, n, out);
    if (in) fclose(in);
    if (out) fclose(out);
    return in && out ? BT_OK : BT_ERR_NOT_FOUND;
}

int write_far(const char *name, const char *mode, const void *data, size_t size)
{
    char *path = far_path(NULL, name);
    FILE *f = fopen(path, mode);
    free(path);
    if (!f) return BT_ERR_NO_FOLDER;
    fwrite(data, 1, size, f);
    fclose(f);
    return BT_OK;
}

char *far_name(const char *dir, const wchar16 *name)
{
    char *n = u8(name), *p = far_path(dir, n);
    free(n);
    return p;
}

int far_put(const char *dir, const wchar16 *local, const wchar16 *remote, int overwrite, int createFolder)
{
    if (!local || !remote) return BT_ERR_PARAM;
    char *far = far_name(dir, remote), *from = local_path(local);
    int ret = !file_exists(from) ? BT_ERR_NOT_FOUND
            : file_exists(far) && !overwrite ? BT_ERR_EXISTS
            : !folder_of_exists(far) && !createFolder ? BT_ERR_NO_FOLDER
            : make_folders_for(far);
    if (ret == BT_OK) ret = copy_file(from, far);
    free(far); free(from);
    return ret;
}

int far_get(const char *dir, const wchar16 *remote, const wchar16 *local)
{
    if (!local || !remote) return BT_ERR_PARAM;
    char *far = far_name(dir, remote), *to = local_path(local);
    int ret = copy_file(far, to);
    free(far); free(to);
    return ret;
}

int far_remove(const char *dir, const wchar16 *remote)
{
    if (!remote) return BT_ERR_PARAM;
    char *far = far_name(dir, remote);
    int ret = file_exists(far) && remove(far) == 0 ? BT_OK : BT_ERR_NOT_FOUND;
    free(far);
    return ret;
}

int far_rename(const char *dir, const wchar16 *from, const wchar16 *to)
{
    if (!from || !to) return BT_ERR_PARAM;
    char *a = far_name(dir, from), *b = far_name(dir, to);
    int ret = !file_exists(a) ? BT_ERR_NOT_FOUND
            : file_exists(b) ? BT_ERR_EXISTS
            : rename(a, b) == 0 ? BT_OK : BT_ERR_NO_FOLDER;
    free(a); free(b);
    return ret;
}

int oldest_in_inbox(wchar16 *filename)
{
    if (!filename) return BT_ERR_PARAM;
    char *inbox = far_path(NULL, "inbox"), best[300] = "";
    struct timespec when = { 0, 0 };
    struct dirent *e;
    DIR *d = opendir(inbox);
    while (d && (e = readdir(d))) {
        char *p;
        struct stat st;
        if (asprintf(&p, "%s/%s", inbox, e->d_name) < 0) break;
        if (stat(p, &st) == 0 && S_ISREG(st.st_mode) && (!*best || st.st_mtim.tv_sec < when.tv_sec
                || (st.st_mtim.tv_sec == when.tv_sec && st.st_mtim.tv_nsec < when.tv_nsec))) {
            when = st.st_mtim;
            snprintf(best, sizeof best, "inbox/%s", e->d_name);
        }
        free(p);
    }
    if (d) closedir(d);
    free(inbox);
    to16(filename, sizeof best, best);
    return BT_OK;
}

/* ---- this machine ---- */

static int by_name(const struct dirent **a, const struct dirent **b)
{
    return strcmp((*a)->d_name, (*b)->d_name);
}

int mac_address(char *out, size_t room)
{
    struct dirent **names;
    int n = scandir("/sys/class/net", &names, NULL, by_name), found = 0;
    for (int i = 0; i < n; i++) {
        char path[512], addr[64] = "";
        FILE *f;
        if (!found && names[i]->d_name[0] != '.' && strcmp(names[i]->d_name, "lo") != 0) {
            snprintf(path, sizeof path, "/sys/class/net/%s/address", names[i]->d_name);
            if ((f = fopen(path, "r"))) {
                if (fscanf(f, "%63s", addr) == 1 && strlen(addr) < room) { strcpy(out, addr); found = 1; }
                fclose(f);
            }
        }
        free(names[i]);
    }
    if (n >= 0) free(names);
    return found ? BT_OK : BT_ERR_NOT_FOUND;
}
