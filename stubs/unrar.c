/*
 * Stand-in for unrar.dll, which no package registry serves here: a small native library on
 * Debian's libarchive that exports only the calls DS-X Manager makes (RAROpenArchiveEx,
 * RARReadHeaderEx, RARProcessFile, RARCloseArchive, RARSetCallback, RARGetDllVersion).
 * Its structures match the Visual Basic structures in src/Form1.vb field for field.
 * Build: gcc -shared -fPIC -o stubs/libunrar.so stubs/unrar.c -larchive
 */
#include <archive.h>
#include <archive_entry.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <wchar.h>

#define ERAR_SUCCESS 0
#define ERAR_END_ARCHIVE 10
#define ERAR_BAD_DATA 12
#define ERAR_BAD_ARCHIVE 13
#define ERAR_EOPEN 15
#define ERAR_UNKNOWN 21
#define UCM_PROCESSDATA 1
#define RAR_SKIP 0

typedef int (*UNRARCALLBACK)(unsigned int msg, intptr_t UserData, intptr_t P1, intptr_t P2);

typedef struct {
    char *ArcName;
    uint16_t *ArcNameW;
    unsigned int OpenMode, OpenResult;
    char *CmtBuf;
    unsigned int CmtBufSize, CmtSize, CmtState, Flags;
    unsigned int Reserved[32];
} RAROpenArchiveDataEx;

typedef struct {
    char ArcName[1024];
    uint16_t ArcNameW[1024];
    char FileName[1024];
    uint16_t FileNameW[1024];
    unsigned int Flags, PackSize, PackSizeHigh, UnpSize, UnpSizeHigh, HostOS, FileCRC, FileTime,
        UnpVer, Method, FileAttr;
    char *CmtBuf;
    unsigned int CmtBufSize, CmtSize, CmtState;
    unsigned int Reserved[1024];
} RARHeaderDataEx;

typedef struct {
    struct archive *arc;
    FILE *raw; /* the archive read as bytes, for what libarchive does not tell: CRC, packed size */
    char name[1024];
    UNRARCALLBACK callback;
    intptr_t user;
} Handle;

static unsigned int le32(const unsigned char *p) {
    return p[0] | p[1] << 8 | p[2] << 16 | (unsigned int)p[3] << 24;
}

/* Walks the RAR 4 blocks from pos to the next file header (type 0x74) and takes its packed
 * size and CRC. Other formats leave both 0. */
static void raw_header(Handle *h, long pos, RARHeaderDataEx *hd) {
    unsigned char b[40];
    for (;;) {
        memset(b, 0, sizeof b);
        if (fseek(h->raw, pos, SEEK_SET) != 0 || fread(b, 1, sizeof b, h->raw) < 7) return;
        unsigned int flags = b[3] | b[4] << 8, size = b[5] | b[6] << 8;
        if (b[2] == 0x74) {
            hd->PackSize = le32(b + 7);
            hd->FileCRC = le32(b + 16);
            if (flags & 0x100) hd->PackSizeHigh = le32(b + 32);
            return;
        }
        if (b[2] == 0x7B || size < 7) return;
        pos += size + ((flags & 0x8000) ? le32(b + 7) : 0);
    }
}

Handle *RAROpenArchiveEx(RAROpenArchiveDataEx *d) {
    Handle *h = calloc(1, sizeof *h);
    h->arc = archive_read_new();
    archive_read_support_format_rar(h->arc);
    archive_read_support_format_rar5(h->arc);
    h->raw = fopen(d->ArcName, "rb");
    d->CmtSize = d->CmtState = 0;
    if (h->raw == NULL || archive_read_open_filename(h->arc, d->ArcName, 65536) != ARCHIVE_OK) {
        d->OpenResult = h->raw == NULL ? ERAR_EOPEN : ERAR_BAD_ARCHIVE;
        archive_read_free(h->arc);
        if (h->raw) fclose(h->raw);
        free(h);
        return NULL;
    }
    snprintf(h->name, sizeof h->name, "%s", d->ArcName);
    d->OpenResult = ERAR_SUCCESS;
    return h;
}

int RARReadHeaderEx(Handle *h, RARHeaderDataEx *hd) {
    struct archive_entry *entry;
    int r = archive_read_next_header(h->arc, &entry);
    if (r == ARCHIVE_EOF) return ERAR_END_ARCHIVE;
    if (r != ARCHIVE_OK && r != ARCHIVE_WARN) return ERAR_BAD_DATA;
    memset(hd->ArcNameW, 0, sizeof hd->ArcNameW);
    memset(hd->FileNameW, 0, sizeof hd->FileNameW);
    snprintf(hd->ArcName, sizeof hd->ArcName, "%s", h->name);
    snprintf(hd->FileName, sizeof hd->FileName, "%s", archive_entry_pathname(entry));
    const wchar_t *wide = archive_entry_pathname_w(entry);
    for (int i = 0; wide && wide[i] && i < 1023; i++) hd->FileNameW[i] = (uint16_t)wide[i];
    int64_t size = archive_entry_size(entry);
    hd->UnpSize = (unsigned int)size;
    hd->UnpSizeHigh = (unsigned int)(size >> 32);
    hd->PackSize = hd->PackSizeHigh = hd->FileCRC = 0;
    /* The position where libarchive began reading this entry's header. */
    raw_header(h, (long)archive_read_header_position(h->arc), hd);
    hd->CmtSize = hd->CmtState = 0;
    return ERAR_SUCCESS;
}

/* Skip passes over the entry; test and extract unpack it and hand each block to the callback,
 * which stops the unpacking by returning -1. */
int RARProcessFile(Handle *h, int operation, char *DestPath, char *DestName) {
    if (operation != RAR_SKIP) {
        char block[65536];
        la_ssize_t n;
        while ((n = archive_read_data(h->arc, block, sizeof block)) > 0) {
            if (h->callback && h->callback(UCM_PROCESSDATA, h->user, (intptr_t)block, n) == -1)
                return ERAR_UNKNOWN;
        }
        if (n < 0) return ERAR_BAD_DATA;
    }
    return archive_read_data_skip(h->arc) == ARCHIVE_OK ? ERAR_SUCCESS : ERAR_BAD_DATA;
}

int RARCloseArchive(Handle *h) {
    archive_read_free(h->arc);
    fclose(h->raw);
    free(h);
    return ERAR_SUCCESS;
}

void RARSetCallback(Handle *h, UNRARCALLBACK callback, intptr_t UserData) {
    h->callback = callback;
    h->user = UserData;
}

int RARGetDllVersion(void) {
    return 8;
}
