/*
 * Stand-in for the handheld terminal's native communication libraries
 * (btCommLib.dll and btUnifyLib.dll), shared part. It is not the terminal's code:
 * it lets the Syrivo.CommLib wrappers run on Linux, with the far side (the PC of
 * the file-transfer protocols, the Bluetooth peers, the request server) played by
 * the folder named by BT_STANDIN_DIR (default: the current directory).
 */
#ifndef BTSTUB_H
#define BTSTUB_H

#include <stdint.h>
#include <stddef.h>

#define EXPORT __attribute__((visibility("default")))

/* Result codes: 0 is success. */
#define BT_OK 0
#define BT_ERR_PARAM (-1)       /* a null pointer, or the wrappers' placeholder for a null argument */
#define BT_ERR_NOT_OPEN (-2)    /* not open, or not connected */
#define BT_ERR_INDEX (-3)       /* index out of range */
#define BT_ERR_NOT_FOUND (-4)   /* no such file or entry */
#define BT_ERR_EXISTS (-5)      /* the file exists and overwrite is false */
#define BT_ERR_NO_FOLDER (-6)   /* the folder is missing and createFolder is false */
#define BT_ERR_PIN (-7)         /* the pin does not have pinlen characters */

typedef uint16_t wchar16;       /* the wrappers marshal strings as UTF-16 */

/* BT_BLUETOOTH_TARGET and BT_BLUETOOTH_DUN_PROPERTY as laid out in LibDef.cs. */
typedef struct { wchar16 addr[13]; wchar16 name[64]; } bt_target;
typedef struct { wchar16 telnumber[64]; wchar16 username[64]; wchar16 password[64]; } bt_dun_property;

/* UTF-16 <-> UTF-8; the returned string is malloc'ed, NULL for a NULL input. */
char *u8(const wchar16 *s);
void to16(wchar16 *dst, size_t room, const char *src);
size_t len16(const wchar16 *s);

/* Clears an open or connected flag: BT_ERR_NOT_OPEN when it was not set. */
int shut(int *flag);

/* Values kept by key: group, two ids. Get returns BT_ERR_NOT_FOUND when nothing was set. */
int kv_set(int group, uint32_t a, uint32_t b, const void *value, size_t size);
int kv_get(int group, uint32_t a, uint32_t b, void *value, size_t size);

/* Paths: a far-side name under the stand-in folder, a local name as given; '\' becomes '/'. */
char *far_path(const char *dir, const char *name);
char *far_name(const char *dir, const wchar16 *name);
char *local_path(const wchar16 *name);
int file_exists(const char *path);
int folder_of_exists(const char *path);
int make_folders_for(const char *path);
/* Copies src to dst: BT_ERR_NOT_FOUND when src is missing, BT_ERR_NO_FOLDER when dst's folder is. */
int copy_file(const char *src, const char *dst);
/* Writes data to the file name on the far side (the stand-in folder's top), fopen mode "wb" or "ab". */
int write_far(const char *name, const char *mode, const void *data, size_t size);

/* File access on the far side, under the stand-in folder's sub-folder dir (NULL: its top). */
int far_put(const char *dir, const wchar16 *local, const wchar16 *remote, int overwrite, int createFolder);
int far_get(const char *dir, const wchar16 *remote, const wchar16 *local);
int far_remove(const char *dir, const wchar16 *remote);
int far_rename(const char *dir, const wchar16 *from, const wchar16 *to);

/* Puts in filename "inbox/<name>" of the oldest file waiting in the stand-in folder's inbox, or "". */
int oldest_in_inbox(wchar16 *filename);

/* The MAC address of this machine's first non-loopback interface. */
int mac_address(char *out, size_t room);

#endif
