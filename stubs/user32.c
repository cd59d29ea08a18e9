/* Stand-in for user32 over X11, not Windows' own: the window calls that src/mUtils.vb makes,
 * answered from the real windows of the X display ($DISPLAY). A handle is the X window id.
 * Mono loads it as libuser32.so for the Declares of Lib "user32" and "user32.dll". */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <stdint.h>
#include <string.h>

typedef int (*EnumProc)(intptr_t hWnd, intptr_t lParam);
typedef struct { int Left, Top, Right, Bottom; } RECT;
typedef struct { int X, Y; } POINTAPI;
typedef struct {
    int Length, flags, showCmd;
    POINTAPI ptMinPosition, ptMaxPosition;
    RECT rcNormalPosition;
} WINDOWPLACEMENT;

static Display *dpy;
static int failed;
static int (*previous)(Display *, XErrorEvent *);

/* Xlib's default handler ends the process; a handle that is gone only makes the call fail. */
static int on_error(Display *d, XErrorEvent *e) { failed = 1; return 0; }

static void begin(void)
{
    if (!dpy) dpy = XOpenDisplay(NULL);
    failed = 0;
    previous = XSetErrorHandler(on_error);
}

/* Waits for the errors of the requests sent, puts the earlier handler back, and tells whether
 * all went through. */
static int end(void)
{
    XSync(dpy, False);
    XSetErrorHandler(previous);
    return !failed;
}

static Window parent_of(Window w, Window *root)
{
    Window parent = 0, *kids = NULL;
    unsigned int n;
    if (XQueryTree(dpy, w, root, &parent, &kids, &n) && kids) XFree(kids);
    return parent;
}

/* Calls proc for each child of w, and with deep for their descendants too; 0 once proc stops. */
static int enum_tree(Window w, EnumProc proc, intptr_t lParam, int deep)
{
    Window root, parent, *kids = NULL;
    unsigned int n, i;
    int go = 1;
    if (!XQueryTree(dpy, w, &root, &parent, &kids, &n)) return 1;
    for (i = 0; go && i < n; i++)
        go = proc(kids[i], lParam) && (!deep || enum_tree(kids[i], proc, lParam, 1));
    if (kids) XFree(kids);
    return go;
}

int EnumWindows(EnumProc proc, int lParam)
{
    int go;
    begin();
    go = enum_tree(DefaultRootWindow(dpy), proc, lParam, 0);
    end();
    return go;
}

int EnumChildWindows(int hWnd, EnumProc proc, int lParam)
{
    int go;
    begin();
    go = enum_tree(hWnd, proc, lParam, 1);
    end();
    return go;
}

/* A top-level window's owner is the window its WM_TRANSIENT_FOR names; any other's, its parent. */
int GetParent(int hWnd)
{
    Window root = 0, parent;
    begin();
    parent = parent_of(hWnd, &root);
    if (parent && parent == root) XGetTransientForHint(dpy, hWnd, &parent);
    end();
    return parent;
}

int IsWindowVisible(int hWnd)
{
    XWindowAttributes a;
    int viewable;
    begin();
    viewable = XGetWindowAttributes(dpy, hWnd, &a) && a.map_state == IsViewable;
    end();
    return viewable;
}

/* Copies at most cch - 1 bytes of WM_NAME and a null into buffer, if given; returns the count. */
static int window_name(int hWnd, char *buffer, int cch)
{
    XTextProperty name;
    int n = 0;
    begin();
    if (XGetWMName(dpy, hWnd, &name)) {
        n = name.nitems;
        if (buffer) {
            if (n > cch - 1) n = cch > 0 ? cch - 1 : 0;
            memcpy(buffer, name.value, n);
            if (cch > 0) buffer[n] = 0;
        }
        XFree(name.value);
    }
    end();
    return n;
}

int GetWindowTextLengthA(int hWnd) { return window_name(hWnd, NULL, 0); }

int GetWindowTextA(int hWnd, char *lpString, int cch) { return window_name(hWnd, lpString, cch); }

/* rcNormalPosition is the window's rectangle, border included, in root (screen) coordinates.
 * Like user32, both placement calls fail unless Length is the size of the structure. */
int GetWindowPlacement(int hWnd, WINDOWPLACEMENT *wp)
{
    XWindowAttributes a;
    Window child;
    int x, y, ok, b;
    begin();
    ok = wp->Length == sizeof *wp && XGetWindowAttributes(dpy, hWnd, &a)
         && XTranslateCoordinates(dpy, hWnd, a.root, -a.border_width, -a.border_width, &x, &y, &child);
    if (ok) {
        b = 2 * a.border_width;
        wp->rcNormalPosition = (RECT){ x, y, x + a.width + b, y + a.height + b };
    }
    end();
    return ok;
}

int SetWindowPlacement(int hWnd, WINDOWPLACEMENT *wp)
{
    RECT r = wp->rcNormalPosition;
    XWindowAttributes a;
    Window root = 0, parent, child;
    int x, y;
    begin();
    if (wp->Length == sizeof *wp && XGetWindowAttributes(dpy, hWnd, &a) && (parent = parent_of(hWnd, &root))
        && XTranslateCoordinates(dpy, parent, root, 0, 0, &x, &y, &child))
        XMoveResizeWindow(dpy, hWnd, r.Left - x, r.Top - y, r.Right - r.Left - 2 * a.border_width,
                          r.Bottom - r.Top - 2 * a.border_width);
    else
        failed = 1;
    return end();
}
