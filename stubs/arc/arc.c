/*
 * libt2earc.so: stand-in for the Windows archiver libraries UNLHA32.DLL, UNZIP32.DLL,
 * 7-ZIP32.DLL, UNRAR32.DLL and ZIP32J.DLL, built on Debian's libarchive.
 * Exports only what src/Arc.vb and frmMain call, in the forms the VB wrappers declare
 * (CharSet Ansi: strings arrive as UTF-8 char* under Mono).
 * Reads lzh, zip, 7z and rar (listing, extraction into memory or below a folder) and writes zip.
 * Commands carry quoted arguments with "\" as separator; "\" is turned into "/" here.
 */
#include <archive.h>
#include <archive_entry.h>
#include <dirent.h>
#include <fnmatch.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <time.h>

/* Arc.INDIVIDUALINFO, sequential layout */
typedef struct {
    uint32_t dwOriginalSize, dwCompressedSize, dwCRC, uFlag, uOSType;
    uint16_t wRatio, wDate, wTime;
    char szFileName[513];
    char dummy1[3];
    char szAttribute[8];
    char szMode[8];
} INDIVIDUALINFO;

enum { LHA, ZIP, SEVENZIP, RAR };

/* An open archive: its entries read at open time, and the search position */
typedef struct {
    int used, fmt, count, pos;
    INDIVIDUALINFO *items;
    char wild[513];
} ARC;

#define MAXARC 64
static ARC arcs[MAXARC];

/* Reader for one format; zip, lha and rar names without a UTF-8 mark are read as Windows code
   page 932, as the Japanese Windows libraries read them */
static struct archive *reader(int fmt, const char *file)
{
    struct archive *a = archive_read_new();
    switch (fmt) {
    case LHA: archive_read_support_format_lha(a); break;
    case ZIP: archive_read_support_format_zip(a); break;
    case SEVENZIP: archive_read_support_format_7zip(a); break;
    case RAR: archive_read_support_format_rar(a); archive_read_support_format_rar5(a); break;
    }
    if (fmt != SEVENZIP) archive_read_set_options(a, "hdrcharset=CP932");
    if (archive_read_open_filename(a, file, 65536) != ARCHIVE_OK) {
        archive_read_free(a);
        return NULL;
    }
    return a;
}

/* The entry's name in UTF-8 ("" when it cannot be converted) */
static const char *entry_name(struct archive_entry *e)
{
    const char *n = archive_entry_pathname_utf8(e);
    if (!n) n = archive_entry_pathname(e);
    return n ? n : "";
}

static int next(struct archive *a, struct archive_entry **e)
{
    int rc = archive_read_next_header(a, e);
    return rc == ARCHIVE_OK || rc == ARCHIVE_WARN;
}

static void slashes(char *s)
{
    for (; *s; s++) if (*s == '\\') *s = '/';
}

/* Splits a command into arguments: "..." is one argument, no escape character */
static int split(const char *cmd, char **argv, int max)
{
    int n = 0;
    while (*cmd && n < max) {
        while (*cmd == ' ') cmd++;
        if (!*cmd) break;
        const char *s = cmd, *e;
        if (*cmd == '"') {
            s = ++cmd;
            e = strchr(s, '"');
            if (!e) e = s + strlen(s);
            cmd = *e ? e + 1 : e;
        } else {
            e = strchr(s, ' ');
            if (!e) e = s + strlen(s);
            cmd = e;
        }
        argv[n] = strndup(s, e - s);
        slashes(argv[n++]);
    }
    return n;
}

static void freeargs(char **argv, int n)
{
    while (n > 0) free(argv[--n]);
}

/* * and ? only; [ ] are plain characters */
static int wild(const char *p, const char *s)
{
    for (; *p; p++, s++) {
        if (*p == '*') {
            for (;; s++) {
                if (wild(p + 1, s)) return 1;
                if (!*s) return 0;
            }
        }
        if (!*s || (*p != '?' && *p != *s)) return 0;
    }
    return !*s;
}

/* "*.*" takes every name; UNZIP32 (and ZIP32J) take [ ] as a character class as well, which is why
   the caller has bZipKakko */
static int match(int fmt, const char *pat, const char *name)
{
    if (!strcmp(pat, "*.*")) return 1;
    return fmt == ZIP ? fnmatch(pat, name, FNM_NOESCAPE) == 0 : wild(pat, name);
}

static short version(void) { return (short)(archive_version_number() / 1000); }

static intptr_t open_archive(int fmt, const char *name)
{
    int h;
    for (h = 0; h < MAXARC && arcs[h].used; h++) ;
    if (h == MAXARC || !name) return 0;
    char *file = strdup(name);
    slashes(file);
    struct archive *a = reader(fmt, file);
    free(file);
    if (!a) return 0;
    ARC *r = &arcs[h];
    struct archive_entry *e;
    int rc;
    r->count = r->pos = 0;
    r->items = NULL;
    while ((rc = archive_read_next_header(a, &e)) == ARCHIVE_OK || rc == ARCHIVE_WARN) {
        r->items = realloc(r->items, (r->count + 1) * sizeof(INDIVIDUALINFO));
        INDIVIDUALINFO *i = &r->items[r->count++];
        memset(i, 0, sizeof *i);
        i->dwOriginalSize = (uint32_t)archive_entry_size(e);
        time_t t = archive_entry_mtime(e);
        struct tm tm;
        localtime_r(&t, &tm);
        i->wDate = (uint16_t)(((tm.tm_year - 80) << 9) | ((tm.tm_mon + 1) << 5) | tm.tm_mday);
        i->wTime = (uint16_t)((tm.tm_hour << 11) | (tm.tm_min << 5) | (tm.tm_sec / 2));
        snprintf(i->szFileName, sizeof i->szFileName, "%s", entry_name(e));
        archive_read_data_skip(a);
    }
    archive_read_free(a);
    if (rc != ARCHIVE_EOF) {
        free(r->items);
        return 0;
    }
    r->used = 1;
    r->fmt = fmt;
    return h + 1;
}

static ARC *get(int h)
{
    return h >= 1 && h <= MAXARC && arcs[h - 1].used ? &arcs[h - 1] : NULL;
}

static int close_archive(int h)
{
    ARC *r = get(h);
    if (!r) return -1;
    free(r->items);
    r->used = 0;
    return 0;
}

/* The next entry matching the wildcard given to FindFirst */
static int find_next(int h, INDIVIDUALINFO *info)
{
    ARC *r = get(h);
    if (!r) return -1;
    while (r->pos < r->count)
        if (match(r->fmt, r->wild, r->items[r->pos++].szFileName)) {
            *info = r->items[r->pos - 1];
            return 0;
        }
    return -1;
}

static int find_first(int h, const char *pat, INDIVIDUALINFO *info)
{
    ARC *r = get(h);
    if (!r) return -1;
    r->pos = 0;
    snprintf(r->wild, sizeof r->wild, "%s", pat ? pat : "*.*");
    slashes(r->wild);
    return find_next(h, info);
}

/* cmd: switches, "archive", "entry": the first matching entry goes into buf */
static int extract_mem(int fmt, const char *cmd, unsigned char *buf, uint32_t size)
{
    char *argv[8];
    int n = split(cmd, argv, 8), k = 0, ret = -1;
    char *args[2] = {NULL, NULL};
    for (int i = 0; i < n; i++)
        if (argv[i][0] != '-' && k < 2) args[k++] = argv[i];
    struct archive *a = k == 2 ? reader(fmt, args[0]) : NULL;
    struct archive_entry *e;
    if (a) {
        while (next(a, &e)) {
            if (!match(fmt, args[1], entry_name(e))) continue;
            la_ssize_t got = 0, r = 0;
            while (got < size && (r = archive_read_data(a, buf + got, size - got)) > 0) got += r;
            ret = r < 0 ? -1 : 0;
            break;
        }
        archive_read_free(a);
    }
    freeargs(argv, n);
    return ret;
}

static void mkdirs(char *path)
{
    for (char *p = path + 1; *p; p++)
        if (*p == '/') {
            *p = 0;
            mkdir(path, 0755);
            *p = '/';
        }
}

/* cmd: switches (and for 7-Zip the command word), "archive", "folder\", "entry"...:
   the matching entries are written below the folder, keeping their relative paths */
static int melt(int fmt, const char *cmd)
{
    char *argv[16];
    int n = split(cmd, argv, 16), k = 0, ret = -1, i = 0;
    char *args[16];
    if (fmt == SEVENZIP) i = 1;
    for (; i < n; i++)
        if (argv[i][0] != '-') args[k++] = argv[i];
    const char *dir = "";
    int first = 1;
    if (k > 1 && args[1][strlen(args[1]) - 1] == '/') dir = args[first++];
    struct archive *a = k > 0 ? reader(fmt, args[0]) : NULL;
    struct archive_entry *e;
    if (a) {
        while (next(a, &e)) {
            const char *name = entry_name(e);
            int m = 0;
            for (i = first; i < k; i++) m |= match(fmt, args[i], name);
            if (!m || archive_entry_filetype(e) != AE_IFREG) continue;
            char *out = malloc(strlen(dir) + strlen(name) + 1);
            strcat(strcpy(out, dir), name);
            mkdirs(out);
            FILE *f = fopen(out, "wb");
            free(out);
            if (!f) { ret = -1; break; }
            char data[65536];
            la_ssize_t r;
            while ((r = archive_read_data(a, data, sizeof data)) > 0) fwrite(data, 1, r, f);
            fclose(f);
            if (r < 0) { ret = -1; break; }
            ret = 0;
        }
        archive_read_free(a);
    }
    freeargs(argv, n);
    return ret;
}

static int by_name(const void *x, const void *y)
{
    return strcmp(*(char *const *)x, *(char *const *)y);
}

/* Adds the files of folder rel ("" = current folder) whose names match pat; with recurse, its
   subfolders too. No folder entries are written (the caller always passes -D). */
static int add_files(struct archive *a, const char *rel, const char *pat, int recurse)
{
    DIR *d = opendir(*rel ? rel : ".");
    if (!d) return -1;
    char **names = NULL;
    int n = 0, ret = 0;
    struct dirent *de;
    while ((de = readdir(d)))
        if (strcmp(de->d_name, ".") && strcmp(de->d_name, "..")) {
            names = realloc(names, (n + 1) * sizeof(char *));
            names[n] = malloc(strlen(rel) + strlen(de->d_name) + 2);
            sprintf(names[n++], "%s%s%s", rel, *rel ? "/" : "", de->d_name);
        }
    closedir(d);
    qsort(names, n, sizeof(char *), by_name);
    for (int i = 0; i < n && ret == 0; i++) {
        struct stat st;
        if (stat(names[i], &st) != 0) { ret = -1; continue; }
        const char *base = strrchr(names[i], '/') ? strrchr(names[i], '/') + 1 : names[i];
        if (S_ISDIR(st.st_mode)) {
            if (recurse) ret = add_files(a, names[i], pat, recurse);
        } else if (S_ISREG(st.st_mode) && match(ZIP, pat, base)) {
            struct archive_entry *e = archive_entry_new();
            archive_entry_copy_stat(e, &st);
            archive_entry_set_pathname(e, names[i]);
            FILE *f = fopen(names[i], "rb");
            if (!f || archive_write_header(a, e) != ARCHIVE_OK) ret = -1;
            char data[65536];
            size_t r;
            while (ret == 0 && (r = fread(data, 1, sizeof data, f)) > 0)
                if (archive_write_data(a, data, r) < 0) ret = -1;
            if (f) fclose(f);
            archive_entry_free(e);
        }
    }
    for (int i = 0; i < n; i++) free(names[i]);
    free(names);
    return ret;
}

/* ZIP32J: "-u -q -D -<level> -r "target" "pattern"" run in the folder to be zipped.
   The target is written afresh, replacing any file of that name. Files go in name
   order, mimetype included, compressed at the given level like every other file. */
static int zip(const char *cmd)
{
    char *argv[16];
    int n = split(cmd, argv, 16), recurse = 0, k = 0, ret = -1;
    char level[2] = "", *args[16];
    for (int i = 0; i < n; i++) {
        if (argv[i][0] == '-' && argv[i][1] >= '0' && argv[i][1] <= '9')
            level[0] = argv[i][1];
        else if (!strcmp(argv[i], "-r")) recurse = 1;
        else if (argv[i][0] != '-') args[k++] = argv[i];
    }
    if (k >= 1) {
        struct archive *a = archive_write_new();
        archive_write_set_format_zip(a);
        if (*level) archive_write_set_format_option(a, "zip", "compression-level", level);
        if (archive_write_open_filename(a, args[0]) == ARCHIVE_OK) {
            ret = 0;
            for (int i = 1; i < k && ret == 0; i++) ret = add_files(a, "", args[i], recurse);
            if (archive_write_close(a) != ARCHIVE_OK) ret = -1;
        }
        archive_write_free(a);
    }
    freeargs(argv, n);
    return ret;
}

#define LISTING(P, F) \
    short P##GetVersion(void) { return version(); } \
    intptr_t P##OpenArchive(void *hwnd, const char *name, uint32_t mode) { return open_archive(F, name); } \
    int P##CloseArchive(int h) { return close_archive(h); } \
    int P##FindFirst(int h, const char *wild, INDIVIDUALINFO *info) { return find_first(h, wild, info); } \
    int P##FindNext(int h, INDIVIDUALINFO *info) { return find_next(h, info); }

LISTING(Unlha, LHA)
LISTING(UnZip, ZIP)
LISTING(SevenZip, SEVENZIP)
LISTING(Unrar, RAR)

int UnlhaExtractMem(void *hwnd, const char *cmd, unsigned char *buf, uint32_t size,
                    uint32_t t, uint16_t attr, uint32_t written)
{
    return extract_mem(LHA, cmd, buf, size);
}

int UnZipExtractMem(void *hwnd, const char *cmd, unsigned char *buf, uint32_t size,
                    uint32_t t, uint16_t attr, uint32_t written)
{
    return extract_mem(ZIP, cmd, buf, size);
}

int SevenZip(void *hwnd, const char *cmd, char *out, int size) { return melt(SEVENZIP, cmd); }
int Unrar(void *hwnd, const char *cmd, char *out, int size) { return melt(RAR, cmd); }
short ZipGetVersion(void) { return version(); }
int Zip(void *hwnd, const char *cmd, char *out, int size) { return zip(cmd); }
