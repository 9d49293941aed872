/* Plain stand-in for user32.dll, the Windows window manager library (not to be had here).
 * Mono loads it as libuser32.so through the dllmap in the .config of the assembly that declares the
 * P/Invoke (JoinNow.exe.config, WelriNor.dll.config, FenbeTra.dll.config); only the functions that
 * the code on its paths calls. Windows here are X windows: the X display the program runs on is
 * asked through libX11, loaded at run time. X windows have no Windows class name: the class of the window in front is the
 * one the host program in front names in the environment variable FOREGROUND_WINDOW_CLASS (Excel's
 * main window is "XLMAIN"); GetClassName copies it, or gives 0 when none is named; GetClassNameW,
 * which callers declared with CharSet.Unicode get, copies it as UTF-16. */
#include <stddef.h>
#include <stdlib.h>
#include <string.h>
#include <dlfcn.h>

typedef void *(*XOpenDisplayFn)(const char *);
typedef int (*XGetInputFocusFn)(void *, unsigned long *, int *);
typedef int (*XCloseDisplayFn)(void *);

/* The window that has the input focus; NULL when none has it (X's None and PointerRoot) or when
 * no display can be opened. */
void *GetForegroundWindow(void)
{
    void *x11 = dlopen("libX11.so.6", RTLD_LAZY);
    unsigned long focus = 0;
    int revert = 0;
    if (x11)
    {
        XOpenDisplayFn open_display = (XOpenDisplayFn)dlsym(x11, "XOpenDisplay");
        XGetInputFocusFn get_input_focus = (XGetInputFocusFn)dlsym(x11, "XGetInputFocus");
        XCloseDisplayFn close_display = (XCloseDisplayFn)dlsym(x11, "XCloseDisplay");
        void *display = open_display && get_input_focus && close_display ? open_display(NULL) : NULL;
        if (display)
        {
            get_input_focus(display, &focus, &revert);
            close_display(display);
        }
        dlclose(x11);
    }
    return focus > 1 ? (void *)focus : NULL;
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

int GetClassNameW(void *hWnd, unsigned short *lpClassName, int nMaxCount)
{
    char cls[256];
    int i, len = GetClassName(hWnd, cls, nMaxCount < 256 ? nMaxCount : 256);
    for (i = 0; i < len; i++) lpClassName[i] = (unsigned char)cls[i];
    if (nMaxCount > 0 && lpClassName) lpClassName[len] = 0;
    return len;
}

/* The key that types character ch on a US keyboard layout: the virtual key code in the low byte and
 * the shift state in the high byte (1 for Shift), as Mono's key events give them; -1 when no key
 * types it. */
int VkKeyScanW(int ch)
{
    static const char plain[] = ";=,-./`[\\]'", shifted[] = ":+<_>?~{|}\"", digits[] = ")!@#$%^&*(";
    static const unsigned char oem[] = { 0xBA, 0xBB, 0xBC, 0xBD, 0xBE, 0xBF, 0xC0, 0xDB, 0xDC, 0xDD, 0xDE };
    const char *p;
    ch &= 0xFFFF;
    if (ch >= 'a' && ch <= 'z') return ch - 'a' + 'A';
    if (ch >= 'A' && ch <= 'Z') return 0x100 | ch;
    if ((ch >= '0' && ch <= '9') || ch == ' ' || ch == '\b' || ch == '\t' || ch == '\r' || ch == 0x1B) return ch;
    if (ch == 0 || ch > 0x7E) return -1;
    if ((p = strchr(plain, ch))) return oem[p - plain];
    if ((p = strchr(shifted, ch))) return 0x100 | oem[p - shifted];
    if ((p = strchr(digits, ch))) return 0x100 | ('0' + (int)(p - digits));
    return -1;
}
