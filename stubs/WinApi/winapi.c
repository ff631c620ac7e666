/*
 * Stand-in for the Windows DLL calls (user32.dll, kernel32.dll) that 004 declares, for Mono on Linux/X11.
 * Built by App.vbproj into the program's folder as libwinapi.so; App.config maps "user32" and "kernel32"
 * to it (Mono dllmap), so the callers stay as they are.
 *
 * - GetAsyncKeyState (App/Base/DemoMode.vb): asks the X server which keys are down now (XQueryKeymap on
 *   $DISPLAY) and answers with the high bit set for a pressed key, as Windows does.
 * - WindowFromPoint, SendMessage (App/Utilities/Generic_Structures.vb, MdiLayout/Dockable_Form.vb,
 *   FrameworkGui/Controls/ToolTipWrapper.vb), CreateWindowEx, SetWindowPos, DestroyWindow (FrameworkGui/Controls/ToolTipWrapper.vb):
 *   there are no native Windows windows here, so no window is found or made and messages go nowhere
 *   (the mouse wheel filter then leaves the message to Mono's own handling).
 * - LoadLibraryA, GetProcAddress, FreeLibrary (PerformanceCalculation/PhaseOptimiser.vb): dlopen, dlsym,
 *   dlclose.
 */
#include <dlfcn.h>
#include <stdint.h>
#include <stddef.h>

typedef struct { int32_t x; int32_t y; } POINT;

/* The few libX11 calls used, declared here so that only the run-time library libX11.so.6 is needed. */
typedef struct _XDisplay Display;
extern Display *XOpenDisplay(const char *name);
extern int XQueryKeymap(Display *display, char keys[32]);
extern unsigned char XKeysymToKeycode(Display *display, unsigned long keysym);

/* Windows virtual key code to X keysym: modifiers, then letters and digits. */
static unsigned long keysym_of(int vkey, unsigned long *second)
{
    *second = 0;
    switch (vkey) {
    case 0x10: *second = 0xffe2; return 0xffe1; /* VK_SHIFT: either Shift */
    case 0x11: *second = 0xffe4; return 0xffe3; /* VK_CONTROL: either Control */
    case 0x12: *second = 0xffea; return 0xffe9; /* VK_MENU: either Alt */
    case 0xA0: return 0xffe1;                   /* VK_LSHIFT */
    case 0xA1: return 0xffe2;                   /* VK_RSHIFT */
    case 0xA2: return 0xffe3;                   /* VK_LCONTROL */
    case 0xA3: return 0xffe4;                   /* VK_RCONTROL */
    case 0xA4: return 0xffe9;                   /* VK_LMENU */
    case 0xA5: return 0xffea;                   /* VK_RMENU */
    }
    if ((vkey >= '0' && vkey <= '9') || (vkey >= 'A' && vkey <= 'Z'))
        return (unsigned long)(vkey >= 'A' ? vkey + 32 : vkey); /* XK_a.. and XK_0.. */
    return 0;
}

static int key_down(Display *display, const char keys[32], unsigned long keysym)
{
    unsigned char code = keysym ? XKeysymToKeycode(display, keysym) : 0;
    return code != 0 && (keys[code / 8] & (1 << (code % 8))) != 0;
}

int16_t GetAsyncKeyState(int32_t vkey)
{
    static Display *display = NULL;
    char keys[32];
    unsigned long second;
    unsigned long first = keysym_of(vkey, &second);

    if (display == NULL)
        display = XOpenDisplay(NULL);
    if (display == NULL || first == 0 || !XQueryKeymap(display, keys))
        return 0;
    return (key_down(display, keys, first) || key_down(display, keys, second)) ? (int16_t)0x8000 : 0;
}

void *WindowFromPoint(POINT point) { return NULL; }

intptr_t SendMessage(void *hwnd, uint32_t msg, intptr_t wparam, intptr_t lparam) { return 0; }

void *CreateWindowEx(int32_t exstyle, const char *classname, const char *windowname, int32_t style, int32_t x,
                     int32_t y, int32_t width, int32_t height, void *parent, int32_t menu, int32_t instance,
                     int32_t param)
{
    return NULL;
}

int32_t SetWindowPos(void *hwnd, void *after, int32_t x, int32_t y, int32_t cx, int32_t cy, int32_t flags) { return 0; }

int32_t DestroyWindow(void *hwnd) { return 0; }

void *LoadLibraryA(const char *name) { return dlopen(name, RTLD_NOW); }

void *GetProcAddress(void *module, const char *name) { return dlsym(module, name); }

int32_t FreeLibrary(void *module) { return dlclose(module) == 0; }
