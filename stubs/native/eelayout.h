/* Stand-in for the maker's EEPROM layout tables, shared by the stand-ins for DllBckup.dll and
   dllAnalisiFile.dll: device types with their EEPROM size and a plain section layout. */
#include <string.h>

typedef struct { unsigned short type; const char *sigla; unsigned int size; } ee_type;

/* Type codes from VMInstruments.InstrType, sizes from Instruments.CreateCollection.
   PA and VL (size 0) report their size themselves, so the caller keeps its own. */
static const ee_type ee_types[] = {
    {9, "LG", 4096}, {10, "BN", 4096}, {11, "TD", 8192}, {12, "MN", 256},
    {13, "AG", 12288}, {14, "NG", 29932}, {21, "PA", 0}, {25, "VL", 0}};
#define EE_NTYPES (sizeof ee_types / sizeof ee_types[0])

/* Mask bit 1 << i selects section i. */
static const char *ee_sect_names[5] = {"work", "options", "calibration", "wheel", "setup"};

static const ee_type *ee_find(unsigned short type, const char *sigla)
{
    unsigned int i;
    for (i = 0; i < EE_NTYPES; i++)
        if (sigla ? strcmp(sigla, ee_types[i].sigla) == 0 : type == ee_types[i].type) return &ee_types[i];
    return 0;
}

/* Bytes 0-1 hold the EE id and version; the rest is split into five equal sections. */
static void ee_section(unsigned int size, int i, unsigned int *start, unsigned int *end)
{
    *start = i == 0 ? 2 : size * i / 5;
    *end = size * (i + 1) / 5;
    if (*end < *start) *end = *start;
}
