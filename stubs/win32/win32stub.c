/* Stand-in for the Windows DLLs shell32.dll, user32.dll and winmm.dll (mapped in turbobrowser.exe.config).
   Calls that reach a host or device are recorded in $STUBS_LOG as "<entry> <args>". */
#include <stdio.h>
#include <stdlib.h>

int GdipCreateBitmapFromScan0(int width, int height, int stride, int format, void *scan0, void **bitmap);

static void record(const char *name, const char *args)
{
    char path[4096];
    const char *log = getenv("STUBS_LOG");
    FILE *f;
    if (!log) {
        snprintf(path, sizeof path, "%s/stubs.log", getenv("HOME"));
        log = path;
    }
    if ((f = fopen(log, "a"))) {
        fprintf(f, "%s %s\n", name, args);
        fclose(f);
    }
}

/* SHFILEINFO starts with hIcon; every file gets the same blank 16x16 ARGB bitmap, which Icon.FromHandle copies. */
void *SHGetFileInfo(const char *path, unsigned attributes, void **info, unsigned size, unsigned flags)
{
    static void *icon;
    if (!icon)
        GdipCreateBitmapFromScan0(16, 16, 0, 0x26200A, NULL, &icon);
    *info = icon;
    return icon;
}

int FlashWindowEx(void *info)
{
    return 0;
}

/* The one blank icon above is shared by every call, so nothing is freed. */
int DestroyIcon(void *icon)
{
    return 1;
}

unsigned SHEmptyRecycleBin(void *hwnd, const void *root, unsigned flags)
{
    char args[16];
    snprintf(args, sizeof args, "%u", flags);
    record("SHEmptyRecycleBin", args);
    return 0;
}

int mciSendStringA(const char *command, char *result, int length, int callback)
{
    record("mciSendStringA", command);
    return 0;
}
