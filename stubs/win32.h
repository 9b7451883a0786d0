/* Stand-in for Windows' gdi32.dll and user32.dll, so that ScreenShotter runs under Mono on X11.
   What both halves share: one X connection, the last X error, and the device context. */
#include <X11/Xlib.h>

/* A DC reads the X drawable d, with its own origin at x,y of that drawable. */
typedef struct { Drawable d; int x, y; } DC;

Display *display(void);
/* Syncs with the X server; nonzero when an X error came since the last call. */
int x_failed(void);
DC *new_dc(Drawable d, int x, int y);
