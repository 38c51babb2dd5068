/*
 * Stand-in for PmBridge.dll, the bridge of the Romexis X-ray program through which DE's IMPORT X
 * (GCImport, part 005) takes a patient's pictures: DxStart, DxExit, DxSetWindowPlacement,
 * DxSelectPatient, DxInquireImage and DxGetImage. Built by DE's project as libPmBridge.so beside
 * the program, where DE.exe.config's dllmap points Mono's "PmBridge.dll" at it.
 * Romexis here is a folder, named by the environment variable PMBRIDGE_FOLDER: one subfolder per
 * patient ID, holding that patient's pictures as BMP files named
 *     <yyyymmdd>_<type>_<number>[_<mask position>-<mask position>...].bmp
 * (e.g. 20240305_1_42_10-25.bmp: taken 2024-03-05, type 1, number 42, tooth mask positions 10 and
 * 25); other files are not served. Strings arrive as UTF-8.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <dirent.h>
#include <sys/stat.h>

#define DX_MAX_INDEX 19
#define DX_MAX_TOOTH 32

static int started;
static char patient[4096];
static struct dirent **images;
static int image_count;

/* Reads date, type, number and mask positions from a picture's name; 0 when it is no served name. */
static int parse(const char *name, int *date, int *type, int *no, short *mask)
{
    char *e;
    long t;
    *date = (int)strtol(name, &e, 10);
    if (*e != '_') return 0;
    *type = (int)strtol(e + 1, &e, 10);
    if (*e != '_') return 0;
    *no = (int)strtol(e + 1, &e, 10);
    while (*e == '_' || *e == '-') {
        t = strtol(e + 1, &e, 10);
        if (t >= 1 && t <= DX_MAX_TOOTH) mask[t] = 1;
    }
    return strcasecmp(e, ".bmp") == 0;
}

static int served(const struct dirent *d)
{
    int date, type, no;
    short mask[DX_MAX_TOOTH + 1];
    return parse(d->d_name, &date, &type, &no, mask);
}

static void drop_images(void)
{
    while (image_count > 0) free(images[--image_count]);
    free(images);
    images = NULL;
}

/* 0 when PMBRIDGE_FOLDER names a folder, else 1. */
unsigned int DxStart(void)
{
    struct stat st;
    const char *folder = getenv("PMBRIDGE_FOLDER");
    started = folder != NULL && stat(folder, &st) == 0 && S_ISDIR(st.st_mode);
    return started ? 0 : 1;
}

short DxExit(void)
{
    drop_images();
    started = 0;
    return 0;
}

/* There is no window to place. */
unsigned int DxSetWindowPlacement(unsigned int uShowCmd)
{
    (void)uShowCmd;
    return 0;
}

/* Selects the patient's pictures, in name order: 1 when not started, 3 when the ID has no folder. */
short DxSelectPatient(const char *pszPatientID, short *pnImageCount)
{
    int n;
    if (!started) return 1;
    drop_images();
    snprintf(patient, sizeof patient, "%s/%s", getenv("PMBRIDGE_FOLDER"), pszPatientID);
    n = scandir(patient, &images, served, alphasort);
    if (n < 0) { images = NULL; return 3; }
    image_count = n;
    *pnImageCount = (short)n;
    return 0;
}

/* Fills the parameters (index 1 type, 4 date, 10 number; the others 0) and the tooth mask
   (positions 1-32). 1 when there is no such picture. */
short DxInquireImage(short nIndex, int *arrImageParam, short *arrToothMask)
{
    int date, type, no;
    if (nIndex < 0 || nIndex >= image_count) return 1;
    memset(arrImageParam, 0, (DX_MAX_INDEX + 1) * sizeof(int));
    memset(arrToothMask, 0, (DX_MAX_TOOTH + 1) * sizeof(short));
    parse(images[nIndex]->d_name, &date, &type, &no, arrToothMask);
    arrImageParam[1] = type;
    arrImageParam[4] = date;
    arrImageParam[10] = no;
    return 0;
}

/* Writes the picture to pszFileName as the BMP it is kept as (nFileFormat 2, the one GCImport
   asks; no other is written); it is neither converted to 8 bits nor enhanced. 1 when there is no
   such picture or another format is asked, 2 when it cannot be read or written. */
short DxGetImage(short nIndex, short nConvertTo8bit, short nEnhance, short nFileFormat, const char *pszFileName)
{
    char path[8192], buf[65536];
    FILE *in, *out;
    size_t n;
    int ok = 1;
    (void)nConvertTo8bit;
    (void)nEnhance;
    if (nIndex < 0 || nIndex >= image_count || nFileFormat != 2) return 1;
    snprintf(path, sizeof path, "%s/%s", patient, images[nIndex]->d_name);
    if ((in = fopen(path, "rb")) == NULL) return 2;
    if ((out = fopen(pszFileName, "wb")) == NULL) { fclose(in); return 2; }
    while ((n = fread(buf, 1, sizeof buf, in)) > 0) ok &= fwrite(buf, 1, n, out) == n;
    ok &= !ferror(in);
    fclose(in);
    ok &= fclose(out) == 0;
    return ok ? 0 : 2;
}
