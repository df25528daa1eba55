/*
 * Stand-in for the device programmer's native library (UPP1X_DLL.dll), built as
 * libUPP1X_DLL.so so that Mono finds it beside both programs. No hardware is driven:
 * it models one programmer with a memory card and one target chip.
 *
 * The card is the folder named by MMC_DIR (default "mmc" in the working directory).
 * Its files are project files in this stand-in's own text format, one key=value a line:
 * Flash= holds the flash image from address 0 as hex digits, a key that is a fuse
 * selector (L, F H E I J K, 0 1 2 3) holds that byte in hex, any other key is a
 * parameter carried as it is. The target chip lives in memory: 64 KiB of flash and
 * eleven fuse bytes, all FF at power-up. TARGET_VOLT gives the target voltage in
 * hundredths of a volt (default 330).
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <dirent.h>
#include <errno.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

/* The numbers of the forms' result enums. */
enum { resOk = 1, progDone = 2, progFound = 4, progIdle = 7, eraChip = 15, prgFlash = 21,
       verifyFlash = 24, VerifyErr = 27, ParmErr = 29, invFile = 33, invFName = 34,
       FileNotFound = 36, FileErr = 37, FileDwnErr = 38, MMCnoMedia = 41 };

/* Reply sizes, NUL included: the smallest buffer any caller passes for that reply. */
#define LINE_SIZE 100
#define PARAMS_SIZE 256
#define LIST_SIZE 500
#define FLASH_SIZE 65536
#define PROG_ID "PRG-0001"

static const char FUSE_KEYS[] = "LFHEIJK0123";
#define FUSES (int)(sizeof FUSE_KEYS - 1)

static unsigned char chip_flash[FLASH_SIZE];
static unsigned char chip_fuse[FUSES];

static struct {
    int open;
    unsigned char flash[FLASH_SIZE];
    int len;
    int fuse[FUSES];   /* -1 where the project gives none */
} proj;

static int state;       /* the step a running cycle is in, 0 when none runs */
static int calls;       /* calls answered in that step */
static int cycle_no;

__attribute__((constructor)) static void power_up(void)
{
    memset(chip_flash, 0xFF, sizeof chip_flash);
    memset(chip_fuse, 0xFF, sizeof chip_fuse);
}

static void reply(char *buf, int size, int *result, int res, const char *fmt, ...)
{
    va_list ap;
    va_start(ap, fmt);
    vsnprintf(buf, size, fmt, ap);
    va_end(ap);
    *result = res;
}

/* Appends one CRLF-ended line when it fits whole. */
static void add_line(char *buf, int size, const char *line)
{
    size_t used = strlen(buf);
    if (used + strlen(line) + 3 <= (size_t)size)
        sprintf(buf + used, "%s\r\n", line);
}

static const char *card_dir(void)
{
    const char *dir = getenv("MMC_DIR");
    if (dir == NULL || *dir == '\0')
        dir = "mmc";
    mkdir(dir, 0777);
    return dir;
}

static char *card_path(const char *name)
{
    char *path;
    if (asprintf(&path, "%s/%s", card_dir(), name) < 0)
        return NULL;
    return path;
}

static FILE *open_card_file(const char *name, const char *mode)
{
    char *path = card_path(name);
    FILE *f = path ? fopen(path, mode) : NULL;
    free(path);
    return f;
}

static int hex_value(const char *s, size_t n, unsigned char *out)
{
    for (size_t i = 0; i < n; i += 2) {
        char pair[3] = { s[i], s[i + 1], 0 };
        if (!isxdigit((unsigned char)pair[0]) || !isxdigit((unsigned char)pair[1]))
            return 0;
        out[i / 2] = (unsigned char)strtol(pair, NULL, 16);
    }
    return 1;
}

static int fuse_index(char key)
{
    const char *p = key ? strchr(FUSE_KEYS, key) : NULL;
    return p ? (int)(p - FUSE_KEYS) : -1;
}

/* Splits a line into key and value; returns 0 for a blank line, -1 when it has no '='. */
static int split_line(char *line, char **value)
{
    line[strcspn(line, "\r\n")] = '\0';
    if (*line == '\0')
        return 0;
    char *eq = strchr(line, '=');
    if (eq == NULL)
        return -1;
    *eq = '\0';
    *value = eq + 1;
    return 1;
}

static int load_project(FILE *f)
{
    char *line = NULL, *value;
    size_t cap = 0;
    int res = resOk;
    memset(proj.flash, 0xFF, sizeof proj.flash);
    proj.len = 0;
    for (int i = 0; i < FUSES; i++)
        proj.fuse[i] = -1;
    while (res == resOk && getline(&line, &cap, f) >= 0) {
        int kind = split_line(line, &value);
        size_t n = kind > 0 ? strlen(value) : 0;
        int fuse = kind > 0 && line[0] && !line[1] ? fuse_index(line[0]) : -1;
        unsigned char byte = 0;
        if (kind < 0)
            res = invFile;
        else if (kind > 0 && strcmp(line, "Flash") == 0) {
            if (n % 2 || n / 2 > FLASH_SIZE || !hex_value(value, n, proj.flash))
                res = invFile;
            proj.len = (int)(n / 2);
        } else if (fuse >= 0) {
            if (n != 2 || !hex_value(value, 2, &byte))
                res = invFile;
            proj.fuse[fuse] = byte;
        }
    }
    free(line);
    return res;
}

void AbortAll(void)
{
    state = 0;
    proj.open = 0;
}

void GetProgIDs(int *result, char *resString)
{
    reply(resString, LIST_SIZE, result, progFound,
          PROG_ID "\r\nstand-in programmer library, no hardware attached\r\n");
}

void InitChannel(int channel, int *result, char *resString)
{
    reply(resString, LINE_SIZE, result, progFound, "programmer %s on channel %d", PROG_ID, channel);
}

static int by_name(const void *a, const void *b)
{
    return strcmp(*(char *const *)a, *(char *const *)b);
}

void GetFileNames(int channel, int *result, char *resString)
{
    DIR *dir = opendir(card_dir());
    char *names[256];
    int count = 0;
    struct dirent *ent;
    (void)channel;
    resString[0] = '\0';
    if (dir == NULL) {
        reply(resString, LINE_SIZE, result, MMCnoMedia, "no card");
        return;
    }
    while ((ent = readdir(dir)) != NULL && count < 256) {
        char *path = card_path(ent->d_name);
        struct stat st;
        if (path && stat(path, &st) == 0 && S_ISREG(st.st_mode))
            names[count++] = strdup(ent->d_name);
        free(path);
    }
    closedir(dir);
    qsort(names, count, sizeof names[0], by_name);
    for (int i = 0; i < count; i++) {
        add_line(resString, LIST_SIZE, names[i]);
        free(names[i]);
    }
    *result = resOk;
}

void OpenAfile(int channel, const char *FileName, int *result, char *resString)
{
    FILE *f = open_card_file(FileName, "r");
    (void)channel;
    proj.open = 0;
    if (f == NULL) {
        reply(resString, LINE_SIZE, result, FileNotFound, "%s not on card", FileName);
        return;
    }
    int res = load_project(f);
    fclose(f);
    proj.open = res == resOk;
    if (proj.open)
        reply(resString, LINE_SIZE, result, res, "%s open, %d flash bytes", FileName, proj.len);
    else
        reply(resString, LINE_SIZE, result, res, "%s is no project file", FileName);
}

void CloseAfile(int channel, int *result, char *resString)
{
    (void)channel;
    proj.open = 0;
    reply(resString, LINE_SIZE, result, resOk, "file closed");
}

void DeleteAfile(int channel, const char *FileName, int *result, char *resString)
{
    char *path = card_path(FileName);
    (void)channel;
    if (path && remove(path) == 0)
        reply(resString, LINE_SIZE, result, resOk, "%s deleted", FileName);
    else
        reply(resString, LINE_SIZE, result, FileNotFound, "%s not on card", FileName);
    free(path);
}

void DownloadFile(int channel, const char *FileName, int *result, char *resString)
{
    const char *base = FileName;
    char data[4096];
    size_t n, total = 0;
    int ok = 1;
    (void)channel;
    if (FileName == NULL || *FileName == '\0') {
        reply(resString, LINE_SIZE, result, invFName, "no file name");
        return;
    }
    for (const char *p = FileName; *p; p++)
        if (*p == '/' || *p == '\\')
            base = p + 1;
    FILE *in = fopen(FileName, "rb");
    if (in == NULL) {
        reply(resString, LINE_SIZE, result, FileNotFound, "%s: %s", base, strerror(errno));
        return;
    }
    FILE *out = open_card_file(base, "wb");
    while (out && (n = fread(data, 1, sizeof data, in)) > 0) {
        ok = ok && fwrite(data, 1, n, out) == n;
        total += n;
    }
    fclose(in);
    if (out == NULL || fclose(out) != 0 || !ok)
        reply(resString, LINE_SIZE, result, FileDwnErr, "%s not written to card", base);
    else
        reply(resString, LINE_SIZE, result, resOk, "%s, %zu bytes on card", base, total);
}

void GetProjParams(int channel, const char *FileName, int *result, char *resString)
{
    FILE *f = open_card_file(FileName, "r");
    char *line = NULL, *value, shown[PARAMS_SIZE];
    size_t cap = 0;
    (void)channel;
    resString[0] = '\0';
    if (f == NULL) {
        reply(resString, LINE_SIZE, result, FileNotFound, "%s not on card", FileName);
        return;
    }
    while (getline(&line, &cap, f) >= 0) {
        if (split_line(line, &value) <= 0)
            continue;
        if (strcmp(line, "Flash") == 0)
            snprintf(shown, sizeof shown, "Flash=%zu bytes", strlen(value) / 2);
        else
            snprintf(shown, sizeof shown, "%s=%s", line, value);
        add_line(resString, PARAMS_SIZE, shown);
    }
    free(line);
    fclose(f);
    *result = resOk;
}

void GetTargVolt(int channel, int *Volt, int *result, char *resString)
{
    const char *setting = getenv("TARGET_VOLT");
    (void)channel;
    *Volt = setting ? atoi(setting) : 330;
    reply(resString, LINE_SIZE, result, resOk, "%d.%02d", *Volt / 100, abs(*Volt % 100));
}

void EraseDevice(int channel, int *result, char *resString)
{
    (void)channel;
    memset(chip_flash, 0xFF, sizeof chip_flash);
    reply(resString, LINE_SIZE, result, resOk, "chip erased");
}

static void start_cycle(int first, const char *what, int *result, char *resString)
{
    if (!proj.open) {
        reply(resString, LINE_SIZE, result, FileErr, "no file open");
        return;
    }
    state = first;
    calls = 0;
    cycle_no++;
    reply(resString, LINE_SIZE, result, resOk, "%s started, cycle %d", what, cycle_no);
}

void ProgDevice(int channel, int *result, char *resString)
{
    (void)channel;
    start_cycle(eraChip, "programming", result, resString);
}

void VerifyDevice(int channel, int *result, char *resString)
{
    (void)channel;
    start_cycle(verifyFlash, "verify", result, resString);
}

static int first_difference(void)
{
    for (int adr = 0; adr < FLASH_SIZE; adr++)
        if (chip_flash[adr] != proj.flash[adr])
            return adr;
    return -1;
}

/* Walks the running cycle one call further; each step lasts 1 + flash bytes / 256 calls. */
void GetProgStatus(int channel, int *result, char *resString)
{
    (void)channel;
    if (state == 0) {
        reply(resString, LINE_SIZE, result, progIdle, "idle");
        return;
    }
    if (calls == 0 && state == eraChip)
        memset(chip_flash, 0xFF, sizeof chip_flash);
    if (calls == 0 && state == prgFlash) {
        memcpy(chip_flash, proj.flash, sizeof chip_flash);
        for (int i = 0; i < FUSES; i++)
            if (proj.fuse[i] >= 0)
                chip_fuse[i] = (unsigned char)proj.fuse[i];
    }
    switch (state) {
    case eraChip: reply(resString, LINE_SIZE, result, state, "erase chip"); break;
    case prgFlash: reply(resString, LINE_SIZE, result, state, "program %d bytes", proj.len); break;
    case verifyFlash: reply(resString, LINE_SIZE, result, state, "verify flash"); break;
    case progDone: reply(resString, LINE_SIZE, result, state, "done"); break;
    default: reply(resString, LINE_SIZE, result, state, "differs at 0x%04X", first_difference());
    }
    if (state == progDone || state == VerifyErr)
        state = 0;
    else if (++calls >= 1 + proj.len / 256) {
        calls = 0;
        state = state == eraChip ? prgFlash
              : state == prgFlash ? verifyFlash
              : first_difference() < 0 ? progDone : VerifyErr;
    }
}

void ReleaseTarget(int channel, int *result, char *resString)
{
    (void)channel;
    reply(resString, LINE_SIZE, result, resOk, "target released");
}

void GetFuses(int channel, char selfuse, int *fuse, int *result, char *resString)
{
    int i = fuse_index(selfuse);
    (void)channel;
    if (i < 0) {
        reply(resString, LINE_SIZE, result, ParmErr, "no fuse '%c'", selfuse);
        return;
    }
    *fuse = chip_fuse[i];
    reply(resString, LINE_SIZE, result, resOk, "%c = 0x%02X", selfuse, chip_fuse[i]);
}

void DownOverBlockF(int channel, const unsigned char *PData, int Adr, int Count, int *result, char *resString)
{
    (void)channel;
    if (!proj.open) {
        reply(resString, LINE_SIZE, result, FileErr, "no file open");
        return;
    }
    if (Adr < 0 || Count < 0 || Adr + Count > FLASH_SIZE) {
        reply(resString, LINE_SIZE, result, ParmErr, "%d bytes at %d lie outside the flash", Count, Adr);
        return;
    }
    memcpy(proj.flash + Adr, PData, Count);
    if (Adr + Count > proj.len)
        proj.len = Adr + Count;
    reply(resString, LINE_SIZE, result, resOk, "%d bytes patched at 0x%04X", Count, Adr);
}
