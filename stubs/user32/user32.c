/*
 * Stand-in for Windows' user32.dll, so that ssCPUPower runs under Mono on X11.
 * Mono loads this library, built as libuser32.so, for every Lib "user32.dll" call. It holds only
 * the functions that the program calls, and answers them from the X server: a window handle is
 * an X window id, as Mono's Form.Handle is.
 */
#include <X11/Xlib.h>
#include <X11/extensions/XInput2.h>
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <unistd.h>

#define WH_MOUSE_LL 14
#define WM_MOUSEMOVE 0x0200
#define WM_LBUTTONDOWN 0x0201
#define WM_RBUTTONDOWN 0x0204
#define WM_MBUTTONDOWN 0x0207
#define WM_MOUSEWHEEL 0x020A
#define WM_XBUTTONDOWN 0x020B
#define WHEEL_DELTA 120
#define POLL_USEC 50000

typedef struct { int32_t left, top, right, bottom; } RECT;

typedef struct {
    int32_t x, y;
    uint32_t mouseData, flags, time;
    uintptr_t dwExtraInfo;
} MSLLHOOKSTRUCT;

typedef intptr_t (*HOOKPROC)(int code, uintptr_t wParam, intptr_t lParam);

struct hook {
    HOOKPROC proc;
    pthread_t thread;
    volatile int quit;
};

/* Moves the child window into the parent at 0,0 and shows it there; returns the old parent. */
uintptr_t SetParent(uintptr_t child, uintptr_t parent)
{
    Display *d = XOpenDisplay(NULL);
    Window root, old = 0, *kids = NULL;
    unsigned int n;

    if (!d)
        return 0;
    if (XQueryTree(d, child, &root, &old, &kids, &n)) {
        if (kids)
            XFree(kids);
        XReparentWindow(d, child, parent ? parent : root, 0, 0);
        XMapWindow(d, child);
    }
    XSync(d, False);
    XCloseDisplay(d);
    return old;
}

/* The window's position on the screen and its size. */
int GetWindowRect(uintptr_t hwnd, RECT *rect)
{
    Display *d = XOpenDisplay(NULL);
    XWindowAttributes wa;
    Window child;
    int x, y, ok = 0;

    if (!d)
        return 0;
    if (XGetWindowAttributes(d, hwnd, &wa) &&
        XTranslateCoordinates(d, hwnd, wa.root, 0, 0, &x, &y, &child)) {
        rect->left = x;
        rect->top = y;
        rect->right = x + wa.width;
        rect->bottom = y + wa.height;
        ok = 1;
    }
    XCloseDisplay(d);
    return ok;
}

static void report(struct hook *h, uintptr_t msg, int x, int y, uint32_t data)
{
    MSLLHOOKSTRUCT ms = { x, y, data, 0, 0, 0 };

    h->proc(0, msg, (intptr_t)&ms);
}

/* Maps a raw X button press to its mouse message; buttons 4 and 5 are the wheel. */
static void report_button(struct hook *h, Display *d, int button)
{
    Window r, c;
    int x, y, wx, wy;
    unsigned int m;

    XQueryPointer(d, DefaultRootWindow(d), &r, &c, &x, &y, &wx, &wy, &m);
    switch (button) {
    case 1: report(h, WM_LBUTTONDOWN, x, y, 0); break;
    case 2: report(h, WM_MBUTTONDOWN, x, y, 0); break;
    case 3: report(h, WM_RBUTTONDOWN, x, y, 0); break;
    case 4: report(h, WM_MOUSEWHEEL, x, y, (uint32_t)WHEEL_DELTA << 16); break;
    case 5: report(h, WM_MOUSEWHEEL, x, y, (uint32_t)-WHEEL_DELTA << 16); break;
    case 8: report(h, WM_XBUTTONDOWN, x, y, 1u << 16); break;
    case 9: report(h, WM_XBUTTONDOWN, x, y, 2u << 16); break;
    }
}

/*
 * Reads the pointer every 50 ms and reports a change of position, never the first reading, and
 * reports every button press that XInput2 sees on the root window.
 */
static void *hook_thread(void *arg)
{
    struct hook *h = arg;
    Display *d = XOpenDisplay(NULL);
    unsigned char mask[XIMaskLen(XI_LASTEVENT)] = { 0 };
    XIEventMask em = { XIAllMasterDevices, sizeof mask, mask };
    int xi, ev, err, major = 2, minor = 2, known = 0, lx = 0, ly = 0;

    if (!d)
        return NULL;
    if (XQueryExtension(d, "XInputExtension", &xi, &ev, &err) &&
        XIQueryVersion(d, &major, &minor) == Success) {
        XISetMask(mask, XI_RawButtonPress);
        XISelectEvents(d, DefaultRootWindow(d), &em, 1);
    }
    while (!h->quit) {
        Window r, c;
        int x, y, wx, wy;
        unsigned int m;

        while (XPending(d)) {
            XEvent e;
            XGenericEventCookie *ck = &e.xcookie;

            XNextEvent(d, &e);
            if (ck->type == GenericEvent && ck->extension == xi && XGetEventData(d, ck)) {
                if (ck->evtype == XI_RawButtonPress)
                    report_button(h, d, ((XIRawEvent *)ck->data)->detail);
                XFreeEventData(d, ck);
            }
        }
        if (XQueryPointer(d, DefaultRootWindow(d), &r, &c, &x, &y, &wx, &wy, &m)) {
            if (known && (x != lx || y != ly))
                report(h, WM_MOUSEMOVE, x, y, 0);
            lx = x;
            ly = y;
            known = 1;
        }
        usleep(POLL_USEC);
    }
    XCloseDisplay(d);
    return NULL;
}

/* Only the low-level mouse hook exists here; the module and thread arguments are not needed. */
void *SetWindowsHookEx(int idHook, HOOKPROC proc, void *hMod, uint32_t threadId)
{
    struct hook *h;

    (void)hMod;
    (void)threadId;
    if (idHook != WH_MOUSE_LL || !proc)
        return NULL;
    h = calloc(1, sizeof *h);
    if (!h)
        return NULL;
    h->proc = proc;
    if (pthread_create(&h->thread, NULL, hook_thread, h)) {
        free(h);
        return NULL;
    }
    return h;
}

/* Ends and joins the hook's thread, so that no call comes after it returns. */
int UnhookWindowsHookEx(void *hhk)
{
    struct hook *h = hhk;

    if (!h)
        return 0;
    h->quit = 1;
    pthread_join(h->thread, NULL);
    free(h);
    return 1;
}

/* There is no other hook in the chain to pass the call to. */
intptr_t CallNextHookEx(void *hhk, int code, uintptr_t wParam, intptr_t lParam)
{
    (void)hhk;
    (void)code;
    (void)wParam;
    (void)lParam;
    return 0;
}
