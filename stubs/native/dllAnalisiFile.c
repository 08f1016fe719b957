/* Stand-in for the maker's dllAnalisiFile.dll: writes "<eeFileName>.txt" beside the exe (the
   folder this library was loaded from) describing an EEPROM image.
   Build: gcc -shared -fPIC -o dllAnalisiFile.dll dllAnalisiFile.c */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <libgen.h>
#include <limits.h>
#include <stdio.h>
#include <stdlib.h>
#include <ctype.h>
#include "eelayout.h"

/* PathH is the layout folder (the device sigla), FileH the layout name, both from BckGetEEName. */
static int report(const char *PathH, const char *FileH, const char *eeFileName, const unsigned char *d, const int *n)
{
    Dl_info di;
    char lib[PATH_MAX], out[PATH_MAX + 300];
    const ee_type *t = ee_find(0, PathH);
    unsigned int i, j, a, b;
    FILE *f;
    if (!d || !n || *n < 2 || !dladdr((void *)report, &di) || !realpath(di.dli_fname, lib)) return 1;
    snprintf(out, sizeof out, "%s/%s.txt", dirname(lib), eeFileName);
    if (!(f = fopen(out, "w"))) return 2;
    fprintf(f, "Layout: %s (folder %s)\n", FileH, PathH);
    fprintf(f, "Device type: %s (%d)\n", PathH, t ? t->type : -1);
    fprintf(f, "EE id: %c (%u)\nEE version: %u\nSize: %d bytes\n", isprint(d[0]) ? d[0] : '?', d[0], d[1], *n);
    for (i = 0; i < 5; i++) {
        ee_section(*n, i, &a, &b);
        fprintf(f, "Section %-11s 0x%05X-0x%05X (%u bytes)\n", ee_sect_names[i], a, b, b - a);
    }
    for (i = 0; i < (unsigned int)*n; i += 16) {
        fprintf(f, "%08X ", i);
        for (j = i; j < i + 16; j++) j < (unsigned int)*n ? fprintf(f, " %02X", d[j]) : fprintf(f, "   ");
        fprintf(f, "  ");
        for (j = i; j < i + 16 && j < (unsigned int)*n; j++) fputc(isprint(d[j]) ? d[j] : '.', f);
        fputc('\n', f);
    }
    return fclose(f) ? 2 : 0;
}

int AnalisiFile(char *PathH, char *FileH, char *eeFileName, unsigned char *eedata, int *eeDataSize)
{
    return report(PathH, FileH, eeFileName, eedata, eeDataSize);
}

int AnalisiFileNoOpen(char *PathH, char *FileH, char *eeFileName, unsigned char *eedata, int *eeDataSize)
{
    return report(PathH, FileH, eeFileName, eedata, eeDataSize);
}
