/* Plain stand-in for the window functions of user32.dll that the Office add-in calls (not to be had
 * here). Mono loads it as libuser32.so through the dllmap in the .config of the assembly that
 * declares the P/Invoke. There is no Windows desktop: no window of this process has a user32
 * handle, so GetForegroundWindow gives none (0). The class name of the window in front is the one
 * the host program in front names in the environment variable FOREGROUND_WINDOW_CLASS (Excel's
 * main window is "XLMAIN"); GetClassName copies it, or gives 0 when no window is in front. */
#include <stdlib.h>
#include <string.h>

void *GetForegroundWindow(void)
{
    return NULL;
}

int GetClassName(void *hWnd, char *lpClassName, int nMaxCount)
{
    const char *cls = getenv("FOREGROUND_WINDOW_CLASS");
    int len;
    (void)hWnd;
    if (!cls || !lpClassName || nMaxCount <= 0) return 0;
    len = (int)strlen(cls);
    if (len > nMaxCount - 1) len = nMaxCount - 1;
    memcpy(lpClassName, cls, len);
    lpClassName[len] = 0;
    return len;
}
