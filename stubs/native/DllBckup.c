/* Stand-in for the maker's DllBckup.dll (backup library): version, EEPROM size per device type,
   layout names and the merge of a backup image into a device image.
   Build: gcc -shared -fPIC -o DllBckup.dll DllBckup.c */
#include <stdio.h>
#include <ctype.h>
#include "eelayout.h"

#pragma pack(push, 1)
typedef struct { unsigned char SwVer, EEid, EEver, Spare; unsigned char *pEE; unsigned int DataLen; } stc_dll_hd;
typedef struct {
    stc_dll_hd Hd;
    short chkRestVer;
    unsigned int EEsize;
    void *fnc;
    char fname[520];
    char path[520];
} stc_dllbck_strm;
#pragma pack(pop)

/* eRestoreErrorCode (modGenerale) */
enum { BADID = 10, BADSIZE = 12, NOMATCHID = 100, WNPREVER = 101, BADRESTVER = 102, BADUVER = 103, NOFULL = 104 };

int BckGetVersion(char *sVer)
{
    strcpy(sVer, "Ver. 1.0.0.0");
    return 0;
}

/* Layout name "BN_A-3" in its folder "BN"; n is the size of each buffer. */
static const ee_type *layout(unsigned short type, unsigned char id, unsigned char ver, char *file, char *path, int n)
{
    const ee_type *t = ee_find(type, 0);
    if (!t || !isupper(id)) return 0;
    snprintf(file, n, "%s_%c-%u", t->sigla, id, ver);
    snprintf(path, n, "%s", t->sigla);
    return t;
}

int BckGetInfo(unsigned short sType, unsigned char swVer, unsigned char EEid, unsigned char EEVer, stc_dllbck_strm *pInfo)
{
    const ee_type *t = layout(sType, EEid, EEVer, pInfo->fname, pInfo->path, sizeof pInfo->fname);
    if (!t) return BADID;
    pInfo->Hd.SwVer = swVer;
    pInfo->Hd.EEid = EEid;
    pInfo->Hd.EEver = EEVer;
    pInfo->Hd.pEE = 0;
    pInfo->Hd.DataLen = t->size;
    pInfo->chkRestVer = EEVer;
    pInfo->EEsize = t->size;
    pInfo->fnc = 0;
    return 0;
}

/* The caller's StringBuilders hold 50 characters. */
int BckGetEEName(unsigned short DevType, stc_dll_hd *pHd, char *FileH, char *PathH)
{
    return layout(DevType, pHd->EEid, pHd->EEver, FileH, PathH, 50) ? 0 : 1;
}

/* Copies the sections selected by Msk from pSrc->pEE into pDst->pEE; bytes 0-1 stay the device's.
   Msk bit 0x1000 goes past the warnings WNPREVER and BADUVER. */
int BckRestoreData(unsigned short DevType, unsigned short Msk, stc_dll_hd *pDst, stc_dll_hd *pSrc)
{
    const ee_type *t = ee_find(DevType, 0);
    unsigned int i, a, b;
    if (!t || !isupper(pDst->EEid) || !isupper(pSrc->EEid)) return BADID;
    if (pDst->EEid != pSrc->EEid) return NOMATCHID;
    if (!pDst->pEE || !pSrc->pEE || pDst->DataLen != pSrc->DataLen || pDst->DataLen < 2 || (t->size && pDst->DataLen != t->size)) return BADSIZE;
    if (pSrc->EEver > pDst->EEver) return BADRESTVER;                 /* backup layout newer than the device's */
    if (pSrc->EEver < pDst->EEver && (Msk & 31) != 31) return NOFULL; /* older layout: full restore only */
    if (!(Msk & 0x1000)) {
        if (pSrc->SwVer < pDst->SwVer) return WNPREVER;               /* backup from older firmware */
        if (pSrc->SwVer > pDst->SwVer) return BADUVER;                /* device firmware older than the backup's */
    }
    for (i = 0; i < 5; i++)
        if (Msk & (1 << i)) {
            ee_section(pDst->DataLen, i, &a, &b);
            memcpy(pDst->pEE + a, pSrc->pEE + a, b - a);
        }
    return 0;
}
