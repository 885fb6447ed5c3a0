/* STAND-IN for the few Windows API functions (user32.dll, kernel32.dll) that 001_SYRARIX's Communications.vb
 * calls to find the simulator by its window title; Mono on Linux has none of them (App.exe.config maps the two
 * DLL names to this library). The host's window list holds one window at most: the simulator's main window, whose
 * title is the "Window" key of the simulator state file named by SIMSTUB_STATE (no file or no key: no window).
 * LoadLibrary finds every library (the SimConnect library is the stand-in, always there); FreeLibrary does nothing. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef int (*WNDENUMPROC)(void *hWnd, int lParam);

static char sTitle[256];

/* The title of the simulator's window from the state file, or "" when there is none. */
static const char *SimWindowTitle(void)
{
    const char *sFile = getenv("SIMSTUB_STATE");
    char sLine[512];
    FILE *f;

    sTitle[0] = 0;
    if (sFile == NULL || (f = fopen(sFile, "r")) == NULL) return sTitle;
    while (fgets(sLine, sizeof sLine, f) != NULL) {
        if (strncmp(sLine, "Window=", 7) == 0) {
            strncpy(sTitle, sLine + 7, sizeof sTitle - 1);
            sTitle[strcspn(sTitle, "\r\n")] = 0;
        }
    }
    fclose(f);
    return sTitle;
}

int EnumWindows(WNDENUMPROC lpEnumFunc, int *lParam)
{
    if (SimWindowTitle()[0] != 0) lpEnumFunc((void *)1, lParam != NULL ? *lParam : 0);
    return 1;
}

int GetWindowTextLengthA(void *hWnd)
{
    return hWnd == (void *)1 ? (int)strlen(SimWindowTitle()) : 0;
}

int GetWindowTextA(void *hWnd, char *lpString, int nMaxCount)
{
    if (hWnd != (void *)1 || nMaxCount < 1) return 0;
    strncpy(lpString, SimWindowTitle(), nMaxCount - 1);
    lpString[nMaxCount - 1] = 0;
    return (int)strlen(lpString);
}

void *LoadLibraryW(const void *lpFileName)
{
    return (void *)1;
}

int FreeLibrary(void *hModule)
{
    return 1;
}
