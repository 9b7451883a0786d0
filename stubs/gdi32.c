/* Stand-in for Windows' gdi32.dll, so that ScreenShotter runs under Mono on X11: a DC is an area of
   the X screen, and a blit reads its pixels and draws them through libgdiplus into the Graphics
   whose HDC the code hands in. */
#include <stdio.h>
#include <stdlib.h>
#include <X11/Xutil.h>
#include <X11/extensions/Xinerama.h>
#include "win32.h"

int GdipReleaseDC(void *graphics, void *hdc);
int GdipGetDC(void *graphics, void **hdc);
int GdipCreateBitmapFromScan0(int width, int height, int stride, int format, unsigned char *scan0, void **bitmap);
int GdipDrawImageRectRectI(void *graphics, void *image, int dstx, int dsty, int dstwidth, int dstheight,
                           int srcx, int srcy, int srcwidth, int srcheight, int srcUnit,
                           void *attributes, void *callback, void *callbackData);
int GdipDisposeImage(void *image);
#define PixelFormat32bppARGB 0x0026200A
#define UnitPixel 2

static Display *dpy;
static int error_code;

static int on_error(Display *d, XErrorEvent *e) { error_code = e->error_code; return 0; }

Display *display(void)
{
    if (!dpy && (dpy = XOpenDisplay(NULL)))
        XSetErrorHandler(on_error);
    return dpy;
}

int x_failed(void)
{
    XSync(display(), False);
    int failed = error_code;
    error_code = 0;
    return failed;
}

DC *new_dc(Drawable d, int x, int y)
{
    DC *dc = malloc(sizeof *dc);
    dc->d = d; dc->x = x; dc->y = y;
    return dc;
}

/* lpszDevice is a screen's DeviceName, "Display N": Xinerama head N, else the whole root window. */
void *CreateDC(void *driver, const char *device, void *output, void *initData)
{
    int n = 0, heads = 0, x = 0, y = 0;
    if (!display()) return NULL;
    sscanf(device, "Display %d", &n);
    if (XineramaIsActive(dpy)) {
        XineramaScreenInfo *info = XineramaQueryScreens(dpy, &heads);
        if (n < heads) { x = info[n].x_org; y = info[n].y_org; }
        XFree(info);
    }
    return new_dc(DefaultRootWindow(dpy), x, y);
}

int DeleteDC(DC *dc) { free(dc); return 1; }

int StretchBlt(void *dest, int xDst, int yDst, int cx, int cy, DC *src, int xSrc, int ySrc,
               int cxSrc, int cySrc, int rop)
{
    void *bitmap, *hdc;
    if (!src) return 0;
    XImage *image = XGetImage(dpy, src->d, src->x + xSrc, src->y + ySrc, cxSrc, cySrc, AllPlanes, ZPixmap);
    if (x_failed() || !image) return 0;
    if (image->bits_per_pixel != 32) { XDestroyImage(image); return 0; }
    /* A 24-bit screen leaves the top byte 0, which libgdiplus would read as transparent. */
    for (int row = 0; row < cySrc; row++)
        for (int col = 0; col < cxSrc; col++)
            image->data[row * image->bytes_per_line + col * 4 + 3] = (char)0xFF;
    /* dest is libgdiplus's Graphics, busy since GetHdc: free it to draw, then mark it busy again. */
    GdipReleaseDC(dest, dest);
    GdipCreateBitmapFromScan0(cxSrc, cySrc, image->bytes_per_line, PixelFormat32bppARGB,
                              (unsigned char *)image->data, &bitmap);
    GdipDrawImageRectRectI(dest, bitmap, xDst, yDst, cx, cy, 0, 0, cxSrc, cySrc, UnitPixel, NULL, NULL, NULL);
    GdipDisposeImage(bitmap);
    GdipGetDC(dest, &hdc);
    XDestroyImage(image);
    return 1;
}

int BitBlt(void *dest, int x, int y, int cx, int cy, DC *src, int xSrc, int ySrc, int rop)
{
    return StretchBlt(dest, x, y, cx, cy, src, xSrc, ySrc, cx, cy, rop);
}
