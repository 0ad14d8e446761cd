/*
 * Stand-in for PBOPC.dll, the OPC server behind it and the PLC it reads: not the real library.
 * Built as libPBOPC.so beside OPCTest.exe, where Mono finds it for `Lib "PBOPC.dll"`.
 * The PLC's items are a text file, one ItemID=Value a line, named by PBOPC_ITEMS at OpcConnect
 * and read anew on each read; while the file exists the server runs. Everything runs on the
 * caller's thread. Only the functions that src/Form1.vb calls and Mono can marshal are here.
 * Strings come in as UTF-8 and go out as UTF-16, as NOTES.md measured for Mono.
 */
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define QUALITY_GOOD 192
#define QUALITY_NOT_CONNECTED 8

enum { ERR_HANDLE = -1, ERR_NO_SERVER = -2, ERR_UNKNOWN_ITEM = -3, ERR_RANGE = -4, ERR_SHUTDOWN = -5 };
enum { FREE, SERVER, GROUP, ITEM, SHUTDOWN };

typedef int (*shutdown_callback)(int);

struct handle {
    int kind;
    int parent;                 /* server of a group or shutdown link, group of an item */
    char name[256];             /* item file of a server, item ID of an item */
    shutdown_callback callback;
    int called;
};

static struct handle handles[256];
static int last_error;

static int fail(int code)
{
    last_error = code;
    return code;
}

static struct handle *held(int h, int kind)
{
    if (h < 1 || h > 256 || handles[h - 1].kind != kind)
        return NULL;
    return &handles[h - 1];
}

static int open_handle(int kind, int parent, const char *name)
{
    for (int i = 0; i < 256; i++)
        if (handles[i].kind == FREE) {
            memset(&handles[i], 0, sizeof handles[i]);
            handles[i].kind = kind;
            handles[i].parent = parent;
            snprintf(handles[i].name, sizeof handles[i].name, "%s", name);
            return i + 1;
        }
    return 0;
}

/* Frees h and every handle that hangs from it. */
static int close_handle(int h, int kind)
{
    if (!held(h, kind))
        return fail(ERR_HANDLE);
    handles[h - 1].kind = FREE;
    for (int i = 0; i < 256; i++)
        if (handles[i].kind != FREE && handles[i].parent == h)
            close_handle(i + 1, handles[i].kind);
    return 0;
}

/* Looks the item up in the server's file: 0 and its value, or an error code. */
static int plc_value(struct handle *server, const char *item, char *value, size_t size)
{
    FILE *file = fopen(server->name, "r");
    char line[512];
    size_t n = strlen(item);
    if (!file)
        return ERR_NO_SERVER;
    while (fgets(line, sizeof line, file))
        if (strncmp(line, item, n) == 0 && line[n] == '=') {
            fclose(file);
            line[strcspn(line, "\r\n")] = 0;
            snprintf(value, size, "%s", line + n + 1);
            return 0;
        }
    fclose(file);
    return ERR_UNKNOWN_ITEM;
}

/* Reads an item's current value; a server whose file is gone calls its shutdown callbacks once. */
static int read_item(int h, char *value, size_t size, int *quality)
{
    struct handle *item = held(h, ITEM);
    if (!item)
        return fail(ERR_HANDLE);
    int server = handles[item->parent - 1].parent;
    int ret = plc_value(&handles[server - 1], item->name, value, size);
    if (ret == ERR_NO_SERVER) {
        int reason = errno;
        for (int i = 0; i < 256; i++)
            if (handles[i].kind == SHUTDOWN && handles[i].parent == server && handles[i].callback && !handles[i].called) {
                handles[i].called = 1;
                handles[i].callback(reason);
            }
        return fail(ERR_SHUTDOWN);
    }
    if (ret < 0)
        return fail(ret);
    *quality = value[0] ? QUALITY_GOOD : QUALITY_NOT_CONNECTED;
    return 0;
}

/* UTF-8 into UTF-16, at most max units and then a 0; gives the number of units. */
static int to_utf16(const char *s, uint16_t *out, int max)
{
    const unsigned char *p = (const unsigned char *)s;
    int n = 0;
    while (*p && n < max) {
        uint32_t c = *p++;
        int more = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
        c &= more ? 0x3F >> more : 0x7F;
        while (more-- && (*p & 0xC0) == 0x80)
            c = c << 6 | (*p++ & 0x3F);
        if (c >= 0x10000 && n + 1 < max) {
            out[n++] = 0xD800 + ((c - 0x10000) >> 10);
            c = 0xDC00 + (c & 0x3FF);
        }
        out[n++] = (uint16_t)c;
    }
    out[n] = 0;
    return n;
}

static uint16_t *new_text(const char *s)
{
    uint16_t *text = malloc((strlen(s) + 1) * sizeof *text);
    to_utf16(s, text, (int)strlen(s));
    return text;
}

int OpcConnect(const char *server_name, const char *server_node)
{
    const char *items = getenv("PBOPC_ITEMS");
    FILE *file = items ? fopen(items, "r") : NULL;
    if (!file)
        return fail(ERR_NO_SERVER), 0;
    fclose(file);
    return open_handle(SERVER, 0, items);
}

int OpcRelease(int server)
{
    return close_handle(server, SERVER);
}

int OpcAddGroup(int server, const char *group_name)
{
    if (!held(server, SERVER))
        return fail(ERR_HANDLE), 0;
    return open_handle(GROUP, server, group_name);
}

int OpcRemoveGroup(int group)
{
    return close_handle(group, GROUP);
}

int OpcAddItem(int group, const char *access_path, const char *item_id)
{
    struct handle *g = held(group, GROUP);
    char value[256];
    if (!g)
        return fail(ERR_HANDLE), 0;
    int ret = plc_value(&handles[g->parent - 1], item_id, value, sizeof value);
    if (ret < 0)
        return fail(ret), 0;
    return open_handle(ITEM, group, item_id);
}

int OpcGetLastError(void)
{
    return last_error;
}

uint16_t *OpcGetErrorString(int server, int error)
{
    char number[16];
    switch (error) {
    case 0: return new_text("Kein Fehler");
    case ERR_HANDLE: return new_text("Ungültiges Handle");
    case ERR_NO_SERVER: return new_text("OPC Server läuft nicht (keine Itemdatei)");
    case ERR_UNKNOWN_ITEM: return new_text("Unbekanntes Item");
    case ERR_RANGE: return new_text("Wert passt nicht in den Datentyp");
    case ERR_SHUTDOWN: return new_text("OPC Server wurde beendet");
    }
    snprintf(number, sizeof number, "%d", error);
    return new_text(number);
}

uint16_t *OpcGetQualityText(int quality)
{
    char number[16];
    switch (quality) {
    case QUALITY_GOOD: return new_text("Good");
    case QUALITY_NOT_CONNECTED: return new_text("Bad: Not Connected");
    }
    snprintf(number, sizeof number, "%d", quality);
    return new_text(number);
}

int OpcReadByte(int item, uint8_t *result, int *quality)
{
    char value[256], *end;
    int ret = read_item(item, value, sizeof value, quality);
    if (ret < 0 || !value[0])
        return ret;
    long number = strtol(value, &end, 10);
    if (*end || number < 0 || number > 255)
        return fail(ERR_RANGE);
    *result = (uint8_t)number;
    return 0;
}

int OpcReadString(int item, uint16_t **result, int length, int *quality)
{
    char value[256];
    int ret = read_item(item, value, sizeof value, quality);
    if (ret < 0)
        return ret;
    to_utf16(value, *result, length);
    return 0;
}

int OpcInitShutdown(int server)
{
    if (!held(server, SERVER))
        return fail(ERR_HANDLE), 0;
    return open_handle(SHUTDOWN, server, "");
}

int OpcReleaseShutdown(int shutdown)
{
    return close_handle(shutdown, SHUTDOWN);
}

/* Gives back the callback set before, as the 32 bits that an Integer holds. */
int OpcSetShutdownCallBack(int shutdown, shutdown_callback callback)
{
    struct handle *link = held(shutdown, SHUTDOWN);
    if (!link)
        return fail(ERR_HANDLE);
    shutdown_callback old = link->callback;
    link->callback = callback;
    return (int)(intptr_t)old;
}
