/* Stand-in for the Windows dpaviapi.dll that 002_Lead's ICCodec calls to list the Video for Windows
   compressors (icInfo only). There is no VfW here: the codecs are read from dpaviapi-codecs.txt beside
   this library, one a line, tab-separated: FOURCC, bit depths (comma-separated), name, description,
   driver; lines starting with '#' are comments. icInfo(i, ...) answers the i-th codec that takes
   biBitCount-bit frames, strings as UTF-16 into 256-character buffers, and returns 0; past the last
   one it sets the handler code to 0 and returns 1. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define FIELD 256

static void put16(uint16_t *out, const char *s)     /* UTF-8 (BMP only) to UTF-16 */
{
    int n = 0;
    const unsigned char *p = (const unsigned char *)s;
    while (*p && n < FIELD - 1) {
        uint16_t c = *p++;
        if (c >= 0xE0 && p[0] && p[1]) { c = ((c & 0x0F) << 12) | ((p[0] & 0x3F) << 6) | (p[1] & 0x3F); p += 2; }
        else if (c >= 0xC0 && p[0]) { c = ((c & 0x1F) << 6) | (p[0] & 0x3F); p++; }
        out[n++] = c;
    }
    out[n] = 0;
}

static int takesBits(const char *list, int bits)
{
    char copy[FIELD];
    strncpy(copy, list, FIELD - 1);
    copy[FIELD - 1] = 0;
    for (char *t = strtok(copy, ", "); t; t = strtok(NULL, ", "))
        if (atoi(t) == bits) return 1;
    return 0;
}

static FILE *openList(void)
{
    Dl_info info;
    char path[4096];
    if (!dladdr((void *)openList, &info) || !info.dli_fname) return NULL;
    snprintf(path, sizeof path, "%s", info.dli_fname);
    char *slash = strrchr(path, '/');
    snprintf(slash ? slash + 1 : path, sizeof path - (slash ? (size_t)(slash + 1 - path) : 0), "dpaviapi-codecs.txt");
    return fopen(path, "r");
}

int icInfo(int i, int biWidth, int biHeight, int biBitCount, int biCompression, int *fccHandler,
           uint16_t *name, uint16_t *description, uint16_t *driver, int debugOn)
{
    char line[1024];
    int found = -1;
    *fccHandler = 0;
    FILE *f = openList();
    if (!f) return 1;
    while (found < i && fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        if (line[0] == '#' || line[0] == 0) continue;
        char *field[5] = { 0 };
        char *p = line;
        for (int k = 0; k < 5 && p; k++) { field[k] = p; p = strchr(p, '\t'); if (p) *p++ = 0; }
        if (!field[4] || strlen(field[0]) != 4 || !takesBits(field[1], biBitCount)) continue;
        if (++found < i) continue;
        const unsigned char *c = (const unsigned char *)field[0];
        *fccHandler = c[0] | (c[1] << 8) | (c[2] << 16) | (c[3] << 24);   /* mmioFOURCC */
        put16(name, field[2]);
        put16(description, field[3]);
        put16(driver, field[4]);
        if (debugOn) fprintf(stderr, "icInfo %d (%dx%d, %d bpp, compression %d): %s\n", i, biWidth, biHeight, biBitCount, biCompression, field[0]);
    }
    fclose(f);
    return found == i ? 0 : 1;
}
