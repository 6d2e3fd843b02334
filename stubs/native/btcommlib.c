/*
 * Stand-in for the terminal's btCommLib.dll (Bluetooth, BiCom, KProtocol, SNMP, USB,
 * utility and wireless LAN calls), built as libbtCommLib.dll.so. Not the terminal's
 * code: the state lives in the process, the Bluetooth peers in range are listed in
 * the stand-in folder's file "devices" (one "address name" a line), the WLAN signal
 * levels in its file "signal" (one number a line, by type), the PC of KProtocol is
 * the stand-in folder itself (waiting files in its "inbox").
 */
#define _GNU_SOURCE
#include "btstub.h"

#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define STANDIN_VERSION "btCommLib stand-in 1.0"
#define MAX_DEVICES 64

enum { KV_LOCAL, KV_CONNECT, KV_WLAN, KV_BICOM, KV_ADAPTER, KV_DUN };

/* Sets (set) or gets a 4-byte value kept by its ids, while open. */
static int keep(int open, int group, uint32_t a, uint32_t b, int32_t *value, int set)
{
    if (!open) return BT_ERR_NOT_OPEN;
    return set ? kv_set(group, a, b, value, sizeof *value) : kv_get(group, a, b, value, sizeof *value);
}

/* ---------------- Utility ---------------- */

EXPORT int btGetCommLibCoreVersion(wchar16 *libver)
{
    if (!libver) return BT_ERR_PARAM;
    to16(libver, sizeof STANDIN_VERSION, STANDIN_VERSION);
    return BT_OK;
}

EXPORT int btSetNetworkAdapter(uint32_t adapter, uint32_t kind, int32_t *value) { return keep(1, KV_ADAPTER, adapter, kind, value, 1); }

EXPORT int btGetNetworkAdapter(uint32_t adapter, uint32_t kind, int32_t *value) { return keep(1, KV_ADAPTER, adapter, kind, value, 0); }

/* ---------------- Wireless LAN ---------------- */

static int wlan_open;

EXPORT int btWLANOpen(void) { wlan_open = 1; return BT_OK; }

EXPORT int btWLANClose(void) { return shut(&wlan_open); }

EXPORT int btWLANGetMacAddr(wchar16 *addr)
{
    char mac[64];
    int ret;
    if (!addr) return BT_ERR_PARAM;
    if (!wlan_open) return BT_ERR_NOT_OPEN;
    if ((ret = mac_address(mac, sizeof mac)) == BT_OK) to16(addr, sizeof mac, mac);
    return ret;
}

/* 1 while the module is open, 0 while it is closed. */
EXPORT int btWLANGetStatus(uint32_t *status)
{
    if (!status) return BT_ERR_PARAM;
    *status = wlan_open ? 1 : 0;
    return BT_OK;
}

EXPORT int btWLANGetSignalLevel(uint32_t type, uint32_t *value)
{
    if (!value) return BT_ERR_PARAM;
    if (!wlan_open) return BT_ERR_NOT_OPEN;
    char *path = far_path(NULL, "signal");
    FILE *f = fopen(path, "r");
    free(path);
    if (!f) return BT_ERR_NOT_FOUND;
    unsigned level;
    int ret = BT_ERR_INDEX;
    for (uint32_t i = 0; fscanf(f, "%u", &level) == 1; i++)
        if (i == type) { *value = level; ret = BT_OK; break; }
    fclose(f);
    return ret;
}

EXPORT int btWLANSetProperty(uint32_t id, int32_t *value) { return keep(wlan_open, KV_WLAN, id, 0, value, 1); }

EXPORT int btWLANGetProperty(uint32_t id, int32_t *value) { return keep(wlan_open, KV_WLAN, id, 0, value, 0); }

/* ---------------- SNMP ---------------- */

EXPORT int btSendSNMPMonitorInfo(void)
{
    char mac[64] = "", *line;
    mac_address(mac, sizeof mac);
    int n = asprintf(&line, "%s %d\n", mac, wlan_open), ret = write_far("snmp.log", "ab", line, n);
    free(line);
    return ret;
}

/* ---------------- USB ---------------- */

static int usb_open;
static uint32_t usb_func, usb_storage;

EXPORT int btUSBOpen(uint32_t funcType, uint32_t storageType)
{
    usb_open = 1; usb_func = funcType; usb_storage = storageType;
    return BT_OK;
}

EXPORT int btUSBClose(void)
{
    if (!usb_open) return BT_ERR_NOT_OPEN;
    usb_open = 0; usb_func = 0; usb_storage = 0;
    return BT_OK;
}

EXPORT int btUSBGetSetting(int32_t *enable, uint32_t *funcType, uint32_t *storageType)
{
    if (!enable || !funcType || !storageType) return BT_ERR_PARAM;
    *enable = usb_open; *funcType = usb_func; *storageType = usb_storage;
    return BT_OK;
}

EXPORT int btUSBGetConnectStatus(int32_t *connect)
{
    if (!connect) return BT_ERR_PARAM;
    *connect = usb_open;
    return BT_OK;
}

/* ---------------- Bluetooth ---------------- */

static int bt_open;
static bt_target inquiry[MAX_DEVICES], paired[MAX_DEVICES];
static uint32_t inquiry_count, paired_count;
enum { LINK_SPP, LINK_HSP, LINK_DUN, LINK_FTP, LINK_PAN, LINK_HID, LINK_HIDDEV, LINK_BICOM, LINKS };
static int linked[LINKS];
static bt_target hid_target;
static int hid_device_open;
static uint32_t hid_leds, hsp_spk, hsp_mic;
static unsigned char spp_loop[65536];
static size_t spp_len;

static int same16(const wchar16 *a, const wchar16 *b)
{
    while (*a && *a == *b) a++, b++;
    return *a == *b;
}

/* Reads the devices in range from the stand-in folder; returns their number. */
static uint32_t in_range(bt_target *list)
{
    char *path = far_path(NULL, "devices"), addr[64], name[256];
    FILE *f = fopen(path, "r");
    uint32_t n = 0;
    free(path);
    while (f && n < MAX_DEVICES && fscanf(f, "%63s %255[^\n]", addr, name) == 2) {
        to16(list[n].addr, 13, addr);
        to16(list[n].name, 64, name);
        n++;
    }
    if (f) fclose(f);
    return n;
}

static int is_placeholder(const bt_target *t)
{
    static const wchar16 ff[] = { 'F','F','F','F','F','F','F','F','F','F','F','F', 0 };
    return !t || same16(t->addr, ff);
}

/* BT_OK when the target is a real device in range of an open radio. */
static int reachable(const bt_target *t)
{
    bt_target list[MAX_DEVICES];
    if (is_placeholder(t)) return BT_ERR_PARAM;
    if (!bt_open) return BT_ERR_NOT_OPEN;
    uint32_t n = in_range(list);
    for (uint32_t i = 0; i < n; i++)
        if (same16(list[i].addr, t->addr)) return BT_OK;
    return BT_ERR_NOT_FOUND;
}

static int link_up(int link, const bt_target *t)
{
    int ret = reachable(t);
    if (ret == BT_OK) linked[link] = 1;
    return ret;
}

static int link_down(int link)
{
    return shut(&linked[link]);
}

static int pick(const bt_target *list, uint32_t count, uint32_t index, bt_target *info)
{
    if (!info) return BT_ERR_PARAM;
    if (!bt_open) return BT_ERR_NOT_OPEN;
    if (index >= count) return BT_ERR_INDEX;
    *info = list[index];
    return BT_OK;
}

EXPORT int btBluetoothOpen(void) { bt_open = 1; return BT_OK; }

EXPORT int btBluetoothClose(void)
{
    if (!bt_open) return BT_ERR_NOT_OPEN;
    bt_open = 0;
    hid_device_open = 0;
    memset(linked, 0, sizeof linked);
    return BT_OK;
}

EXPORT int btBluetoothSetLocalInfo(uint32_t id, int32_t *value) { return keep(bt_open, KV_LOCAL, id, 0, value, 1); }

EXPORT int btBluetoothGetLocalInfo(uint32_t id, int32_t *value) { return keep(bt_open, KV_LOCAL, id, 0, value, 0); }

EXPORT int btBluetoothInquiry(uint32_t *devnum)
{
    if (!devnum) return BT_ERR_PARAM;
    if (!bt_open) return BT_ERR_NOT_OPEN;
    *devnum = inquiry_count = in_range(inquiry);
    return BT_OK;
}

/* Drops the results of the last inquiry. */
EXPORT int btBluetoothCancelInquiry(void)
{
    if (!bt_open) return BT_ERR_NOT_OPEN;
    inquiry_count = 0;
    return BT_OK;
}

EXPORT int btBluetoothGetInquiryResult(uint32_t index, bt_target *info)
{
    return pick(inquiry, inquiry_count, index, info);
}

EXPORT int btBluetoothPairing(bt_target *info, uint32_t pinlen, wchar16 *pin)
{
    int ret = pin ? reachable(info) : BT_ERR_PARAM;
    if (ret != BT_OK) return ret;
    if (len16(pin) != pinlen) return BT_ERR_PIN;
    for (uint32_t i = 0; i < paired_count; i++)
        if (same16(paired[i].addr, info->addr)) return BT_OK;
    if (paired_count == MAX_DEVICES) return BT_ERR_INDEX;
    paired[paired_count++] = *info;
    return BT_OK;
}

EXPORT int btBluetoothUnPairing(bt_target *info)
{
    if (is_placeholder(info)) return BT_ERR_PARAM;
    if (!bt_open) return BT_ERR_NOT_OPEN;
    for (uint32_t i = 0; i < paired_count; i++)
        if (same16(paired[i].addr, info->addr)) {
            memmove(&paired[i], &paired[i + 1], (paired_count - i - 1) * sizeof paired[0]);
            paired_count--;
            return BT_OK;
        }
    return BT_ERR_NOT_FOUND;
}

EXPORT int btBluetoothGetPairDevice(uint32_t *devnum)
{
    if (!devnum) return BT_ERR_PARAM;
    if (!bt_open) return BT_ERR_NOT_OPEN;
    *devnum = paired_count;
    return BT_OK;
}

EXPORT int btBluetoothGetPairDeviceResult(uint32_t index, bt_target *info)
{
    return pick(paired, paired_count, index, info);
}

EXPORT int btBluetoothSPPConnect(bt_target *info, uint32_t timeout)
{
    (void)timeout;
    spp_len = 0;
    return link_up(LINK_SPP, info);
}

/* What is sent comes back on receive. */
EXPORT int btBluetoothSPPSend(unsigned char *buffer, uint32_t dsize, uint32_t *ssize)
{
    if (!buffer || !ssize) return BT_ERR_PARAM;
    if (!linked[LINK_SPP]) return BT_ERR_NOT_OPEN;
    size_t n = dsize < sizeof spp_loop - spp_len ? dsize : sizeof spp_loop - spp_len;
    memcpy(spp_loop + spp_len, buffer, n);
    spp_len += n;
    *ssize = (uint32_t)n;
    return BT_OK;
}

EXPORT int btBluetoothSPPRecv(unsigned char *buffer, uint32_t dsize, uint32_t *rsize)
{
    if (!buffer || !rsize) return BT_ERR_PARAM;
    if (!linked[LINK_SPP]) return BT_ERR_NOT_OPEN;
    size_t n = dsize < spp_len ? dsize : spp_len;
    memcpy(buffer, spp_loop, n);
    memmove(spp_loop, spp_loop + n, spp_len - n);
    spp_len -= n;
    *rsize = (uint32_t)n;
    return BT_OK;
}

EXPORT int btBluetoothSPPDisconnect(void) { return link_down(LINK_SPP); }

EXPORT int btBluetoothHSPConnect(bt_target *info) { return link_up(LINK_HSP, info); }

EXPORT int btBluetoothHSPSetGain(uint32_t spkgain, uint32_t micgain)
{
    if (!linked[LINK_HSP]) return BT_ERR_NOT_OPEN;
    hsp_spk = spkgain; hsp_mic = micgain;
    return BT_OK;
}

EXPORT int btBluetoothHSPGetGain(uint32_t *spkgain, uint32_t *micgain)
{
    if (!spkgain || !micgain) return BT_ERR_PARAM;
    if (!linked[LINK_HSP]) return BT_ERR_NOT_OPEN;
    *spkgain = hsp_spk; *micgain = hsp_mic;
    return BT_OK;
}

EXPORT int btBluetoothHSPDisconnect(void) { return link_down(LINK_HSP); }

/* A DUN entry, kept under the hash of its name: the target, then the property. */
typedef struct { bt_target target; bt_dun_property prop; wchar16 entry[64]; } dun_entry;

static uint32_t hash16(const wchar16 *s)
{
    uint32_t h = 2166136261u;
    while (*s) h = (h ^ *s++) * 16777619u;
    return h;
}

static int dun_placeholder(const bt_dun_property *p)
{
    static const wchar16 tel[] = { '1','2','3','4','5','6','7','8','9','0', 0 };
    return !p || same16(p->telnumber, tel);
}

static int dun_find(const wchar16 *entryname, dun_entry *e)
{
    if (!entryname) return BT_ERR_PARAM;
    if (!bt_open) return BT_ERR_NOT_OPEN;
    int ret = kv_get(KV_DUN, hash16(entryname), 0, e, sizeof *e);
    return ret == BT_OK && !same16(e->entry, entryname) ? BT_ERR_NOT_FOUND : ret;
}

EXPORT int btBluetoothDUNSetProperty(bt_target *info, wchar16 *entryname, bt_dun_property *prop)
{
    dun_entry e;
    if (is_placeholder(info) || dun_placeholder(prop) || !entryname || len16(entryname) >= 64) return BT_ERR_PARAM;
    if (!bt_open) return BT_ERR_NOT_OPEN;
    e.target = *info;
    e.prop = *prop;
    memcpy(e.entry, entryname, (len16(entryname) + 1) * sizeof(wchar16));
    return kv_set(KV_DUN, hash16(entryname), 0, &e, sizeof e);
}

EXPORT int btBluetoothDUNGetProperty(bt_target *info, wchar16 *entryname, bt_dun_property *prop)
{
    dun_entry e;
    if (!info || !prop) return BT_ERR_PARAM;
    int ret = dun_find(entryname, &e);
    if (ret == BT_OK) { *info = e.target; *prop = e.prop; }
    return ret;
}

EXPORT int btBluetoothDUNConnect(bt_target *info, wchar16 *entryname)
{
    dun_entry e;
    int ret = dun_find(entryname, &e);
    return ret == BT_OK ? link_up(LINK_DUN, info) : ret;
}

EXPORT int btBluetoothDUNDisconnect(void) { return link_down(LINK_DUN); }

EXPORT int btBluetoothFTPConnect(bt_target *info, wchar16 *password)
{
    return password ? link_up(LINK_FTP, info) : BT_ERR_PARAM;
}

/* The peer's files are those under the stand-in folder. */
EXPORT int btBluetoothFTPPut(wchar16 *lpath, wchar16 *rpath)
{
    return linked[LINK_FTP] ? far_put(NULL, lpath, rpath, 1, 0) : BT_ERR_NOT_OPEN;
}

EXPORT int btBluetoothFTPGet(wchar16 *lpath, wchar16 *rpath)
{
    return linked[LINK_FTP] ? far_get(NULL, rpath, lpath) : BT_ERR_NOT_OPEN;
}

EXPORT int btBluetoothFTPDelete(wchar16 *rpath)
{
    return linked[LINK_FTP] ? far_remove(NULL, rpath) : BT_ERR_NOT_OPEN;
}

EXPORT int btBluetoothFTPDisconnect(void) { return link_down(LINK_FTP); }

EXPORT int btBluetoothPANConnect(bt_target *info) { return link_up(LINK_PAN, info); }

EXPORT int btBluetoothPANDisconnect(void) { return link_down(LINK_PAN); }

EXPORT int btBluetoothHIDConnect(bt_target *info) { return link_up(LINK_HID, info); }

EXPORT int btBluetoothHIDDisconnect(void) { return link_down(LINK_HID); }

EXPORT int btBluetoothHIDDeviceOpen(uint32_t openmode)
{
    (void)openmode;
    if (!bt_open) return BT_ERR_NOT_OPEN;
    hid_device_open = 1;
    return BT_OK;
}

EXPORT int btBluetoothHIDDeviceConnect(bt_target *info)
{
    if (!hid_device_open) return BT_ERR_NOT_OPEN;
    int ret = link_up(LINK_HIDDEV, info);
    if (ret == BT_OK) { hid_target = *info; hid_leds = 0; }
    return ret;
}

/*
 * Appends "control_key key" to the stand-in folder's file hid.log. The lock keys
 * (HID usages 0x53 Num Lock, 0x39 Caps Lock, 0x47 Scroll Lock) toggle the key LED
 * state bits 0, 1 and 2.
 */
EXPORT int btBluetoothHIDDeviceSend(uint32_t control_key, uint32_t key)
{
    if (!linked[LINK_HIDDEV]) return BT_ERR_NOT_OPEN;
    char *line;
    int n = asprintf(&line, "%u %u\n", control_key, key), ret = write_far("hid.log", "ab", line, n);
    free(line);
    if (ret == BT_OK) hid_leds ^= key == 0x53 ? 1 : key == 0x39 ? 2 : key == 0x47 ? 4 : 0;
    return ret;
}

EXPORT int btBluetoothHIDDeviceGetInfo(bt_target *info, uint32_t *connectstate, uint32_t *keyledstate)
{
    if (!info || !connectstate || !keyledstate) return BT_ERR_PARAM;
    if (!hid_device_open) return BT_ERR_NOT_OPEN;
    *connectstate = linked[LINK_HIDDEV];
    *keyledstate = hid_leds;
    if (linked[LINK_HIDDEV]) *info = hid_target; else memset(info, 0, sizeof *info);
    return BT_OK;
}

EXPORT int btBluetoothHIDDeviceDisconnect(void) { return link_down(LINK_HIDDEV); }

EXPORT int btBluetoothSetConnectInfo(uint32_t id, int32_t *value) { return keep(bt_open, KV_CONNECT, id, 0, value, 1); }

EXPORT int btBluetoothGetConnectInfo(uint32_t id, int32_t *value) { return keep(bt_open, KV_CONNECT, id, 0, value, 0); }

/* ---------------- BiCom ---------------- */

EXPORT int btBiComConnect(bt_target *info, uint32_t timeout)
{
    (void)timeout;
    return link_up(LINK_BICOM, info);
}

/* Appends what is sent to the stand-in folder's file bicom.out. */
EXPORT int btBiComSend(unsigned char *buffer, uint32_t dsize, uint32_t output)
{
    (void)output;
    if (!buffer) return BT_ERR_PARAM;
    if (!linked[LINK_BICOM]) return BT_ERR_NOT_OPEN;
    return write_far("bicom.out", "ab", buffer, dsize);
}

EXPORT int btBiComDisconnect(void) { return link_down(LINK_BICOM); }

EXPORT int btBiComSetProperty(uint32_t id, int32_t *value) { return keep(1, KV_BICOM, id, 0, value, 1); }

EXPORT int btBiComGetProperty(uint32_t id, int32_t *value) { return keep(1, KV_BICOM, id, 0, value, 0); }

/* ---------------- KProtocol ---------------- */

static int comm_session;

EXPORT int btCommListen(uint32_t timeout, uint32_t cancelKey, wchar16 *filename)
{
    (void)timeout; (void)cancelKey;
    int ret = oldest_in_inbox(filename);
    if (ret == BT_OK) comm_session = 1;
    return ret;
}

EXPORT int btCommConnect(uint32_t timeout, uint32_t cancelKey)
{
    (void)timeout; (void)cancelKey;
    comm_session = 1;
    return BT_OK;
}

EXPORT int btCommDisconnect(uint32_t timeout, uint32_t cancelKey)
{
    (void)timeout; (void)cancelKey;
    return shut(&comm_session);
}

EXPORT int btCommPutFile(wchar16 *localFile, wchar16 *remoteFile, int32_t overWrite, int32_t createFolder, uint32_t timeout, uint32_t cancelKey)
{
    (void)timeout; (void)cancelKey;
    return comm_session ? far_put(NULL, localFile, remoteFile, overWrite, createFolder) : BT_ERR_NOT_OPEN;
}

EXPORT int btCommGetFile(wchar16 *remoteFile, wchar16 *localFile, uint32_t timeout, uint32_t cancelKey)
{
    (void)timeout; (void)cancelKey;
    return comm_session ? far_get(NULL, remoteFile, localFile) : BT_ERR_NOT_OPEN;
}

EXPORT int btCommRemoveFile(wchar16 *remoteFile, uint32_t timeout, uint32_t cancelKey)
{
    (void)timeout; (void)cancelKey;
    return comm_session ? far_remove(NULL, remoteFile) : BT_ERR_NOT_OPEN;
}

EXPORT int btCommRenameFile(wchar16 *oldFile, wchar16 *newFile, uint32_t timeout, uint32_t cancelKey)
{
    (void)timeout; (void)cancelKey;
    return comm_session ? far_rename(NULL, oldFile, newFile) : BT_ERR_NOT_OPEN;
}
