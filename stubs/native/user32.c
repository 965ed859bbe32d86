/* Native replacement (not Windows): the user32 functions the product calls (ToolsBase's and LngSw's
 * WindowsFormHelper, ExpERP's ToolCommands), built by build.sh into out/libuser32.so.
 * Window handles of Mono's Windows Forms are X11 window ids; libX11 is opened at run time
 * (as Mono's Windows Forms does), so nothing here needs X11 headers.
 *   GetWindowRect / GetWindowInfo: the window's rectangle on the screen, where it can be had
 *                                  (0 / FALSE and an empty rectangle otherwise).
 *   GetForegroundWindow:           the window holding the X input focus (0 when none).
 *   SetParent:                     no parent to dock into: nothing changes, 0 (failure) is answered,
 *                                  so a form stays a top-level window placed in screen coordinates. */
#include <dlfcn.h>
#include <stddef.h>
#include <string.h>

typedef struct { int left, top, right, bottom; } RECT;
typedef struct {
    unsigned int cbSize;
    RECT rcWindow;
    RECT rcClient;
    unsigned int dwStyle, dwExStyle, dwWindowStatus, cxWindowBorders, cyWindowBorders;
    unsigned short atomWindowType, wCreatorVersion;
} WINDOWINFO;

typedef unsigned long XID;
typedef int (*XErrorHandler)(void *display, void *event);

static void *x11lib;
static void *display;
static void *(*pXOpenDisplay)(const char *);
static XID (*pXDefaultRootWindow)(void *);
static int (*pXGetGeometry)(void *, XID, XID *, int *, int *, unsigned int *, unsigned int *, unsigned int *, unsigned int *);
static int (*pXTranslateCoordinates)(void *, XID, XID, int, int, int *, int *, XID *);
static int (*pXGetInputFocus)(void *, XID *, int *);
static int (*pXSync)(void *, int);
static XErrorHandler (*pXSetErrorHandler)(XErrorHandler);

static int x11_error;
static int ignore_error(void *d, void *e) { (void)d; (void)e; x11_error = 1; return 0; }

static int open_x11(void)
{
    if (display)
        return 1;
    if (!x11lib)
        x11lib = dlopen("libX11.so.6", RTLD_LAZY);
    if (!x11lib)
        return 0;
    pXOpenDisplay = (void *(*)(const char *))dlsym(x11lib, "XOpenDisplay");
    pXDefaultRootWindow = (XID (*)(void *))dlsym(x11lib, "XDefaultRootWindow");
    pXGetGeometry = (int (*)(void *, XID, XID *, int *, int *, unsigned int *, unsigned int *, unsigned int *, unsigned int *))dlsym(x11lib, "XGetGeometry");
    pXTranslateCoordinates = (int (*)(void *, XID, XID, int, int, int *, int *, XID *))dlsym(x11lib, "XTranslateCoordinates");
    pXGetInputFocus = (int (*)(void *, XID *, int *))dlsym(x11lib, "XGetInputFocus");
    pXSync = (int (*)(void *, int))dlsym(x11lib, "XSync");
    pXSetErrorHandler = (XErrorHandler (*)(XErrorHandler))dlsym(x11lib, "XSetErrorHandler");
    if (!pXOpenDisplay || !pXDefaultRootWindow || !pXGetGeometry || !pXTranslateCoordinates
        || !pXGetInputFocus || !pXSync || !pXSetErrorHandler)
        return 0;
    display = pXOpenDisplay(NULL);
    return display != NULL;
}

/* screen rectangle of an X window; 0 when there is no display or no such window */
static int window_rect(XID window, RECT *rect)
{
    XID root = 0, child = 0;
    int x = 0, y = 0, sx = 0, sy = 0, ok;
    unsigned int w = 0, h = 0, border = 0, depth = 0;
    XErrorHandler old;
    if (window == 0 || !open_x11())
        return 0;
    x11_error = 0;
    old = pXSetErrorHandler(ignore_error);
    ok = pXGetGeometry(display, window, &root, &x, &y, &w, &h, &border, &depth)
         && pXTranslateCoordinates(display, window, root, 0, 0, &sx, &sy, &child);
    pXSync(display, 0);
    pXSetErrorHandler(old);
    if (!ok || x11_error)
        return 0;
    rect->left = sx;
    rect->top = sy;
    rect->right = sx + (int)w;
    rect->bottom = sy + (int)h;
    return 1;
}

int GetWindowRect(int hwnd, RECT *lpRect)
{
    RECT r = { 0, 0, 0, 0 };
    int ok = window_rect((XID)(unsigned int)hwnd, &r);
    if (lpRect)
        *lpRect = r;
    return ok;
}

int GetWindowInfo(void *hwnd, WINDOWINFO *pwi)
{
    RECT r = { 0, 0, 0, 0 };
    int ok = window_rect((XID)hwnd, &r);
    if (pwi) {
        unsigned int size = pwi->cbSize;
        memset(pwi, 0, sizeof(*pwi));
        pwi->cbSize = size;
        pwi->rcWindow = r;
        pwi->rcClient = r;
    }
    return ok;
}

void *GetForegroundWindow(void)
{
    XID focus = 0;
    int revert = 0;
    XErrorHandler old;
    if (!open_x11())
        return NULL;
    old = pXSetErrorHandler(ignore_error);
    pXGetInputFocus(display, &focus, &revert);
    pXSetErrorHandler(old);
    if (focus <= 1) /* None or PointerRoot */
        return NULL;
    return (void *)focus;
}

int SetParent(int hWndChild, int hWndNewParent)
{
    (void)hWndChild;
    (void)hWndNewParent;
    return 0;
}
