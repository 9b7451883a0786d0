/* Stand-in for Windows' user32.dll, so that ScreenShotter runs under Mono on X11: a window handle is
   an X window id, and a window's DC reads the X screen where the window stands. */
#include <stdint.h>
#include <stdlib.h>
#include <unistd.h>
#include "win32.h"

#define WM_SYSCOMMAND 0x112
#define SC_RESTORE 0xF120

typedef struct { int left, top, right, bottom; } RECT;

static int attributes(Window w, XWindowAttributes *a)
{
    if (!display()) return 0;
    if (XGetWindowAttributes(display(), w, a)) return 1;
    x_failed();
    return 0;
}

/* The child of the root window that holds w; with map set, w and each window up to it are mapped. */
static Window top_level(Window w, int map)
{
    Window root, parent, *children;
    unsigned int n;
    while (XQueryTree(display(), w, &root, &parent, &children, &n)) {
        if (children) XFree(children);
        if (map) XMapWindow(display(), w);
        if (parent == root) break;
        w = parent;
    }
    return w;
}

/* The window's outer rectangle, border included, in screen coordinates; left empty on failure. */
intptr_t GetWindowRect(Window w, RECT *rect)
{
    XWindowAttributes a;
    Window child;
    int x, y;
    if (!attributes(w, &a)) return 0;
    XTranslateCoordinates(display(), w, a.root, -a.border_width, -a.border_width, &x, &y, &child);
    rect->left = x;
    rect->top = y;
    rect->right = x + a.width + 2 * a.border_width;
    rect->bottom = y + a.height + 2 * a.border_width;
    return 1;
}

/* Reads the screen with its origin at the window's top-left, so what covers the window shows too. */
void *GetWindowDC(Window w)
{
    RECT r;
    if (!GetWindowRect(w, &r)) return NULL;
    return new_dc(DefaultRootWindow(display()), r.left, r.top);
}

intptr_t ReleaseDC(Window w, DC *dc) { free(dc); return 1; }

/* Under X the window is iconic when it or its top-level window is unmapped. */
int IsIconic(unsigned int hwnd)
{
    XWindowAttributes a;
    return attributes(hwnd, &a) && a.map_state != IsViewable;
}

/* SC_RESTORE maps the window and those that hold it, raises its top-level window and waits until
   the window is viewable. */
int SendMessage(unsigned int hwnd, int wMsg, int wParam, int lParam)
{
    XWindowAttributes a;
    if (wMsg != WM_SYSCOMMAND || wParam != SC_RESTORE || !display()) return 0;
    XRaiseWindow(display(), top_level(hwnd, 1));
    for (int i = 0; i < 100 && attributes(hwnd, &a) && a.map_state != IsViewable; i++)
        usleep(10000);
    x_failed();
    return 0;
}

int SetForegroundWindow(unsigned int hwnd)
{
    if (!display()) return 0;
    XRaiseWindow(display(), top_level(hwnd, 0));
    XSetInputFocus(display(), hwnd, RevertToParent, CurrentTime);
    return !x_failed();
}
