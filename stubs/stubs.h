/* Stand-in for Windows (user32, gdi32, psapi) and for Hook DLL.dll, shared declarations.
 * Windows handles are plain numbers here: an HDC is a GpGraphics, an HBITMAP or HICON a GpBitmap
 * of libgdiplus, a window handle an X window id (the program's forms) or a number the user picks
 * (the desktop's windows). */
#include <stdint.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>

typedef struct { int x, y; } POINT;
typedef struct { int left, top, right, bottom; } RECT;
/* libgdiplus fills more than the fields that Windows declares */
typedef struct { unsigned width, height; int stride, format; void *scan0; uintptr_t reserved, more[16]; } BitmapData;
typedef struct { int x, y, width, height; } GpRect;

/* libgdiplus, declared here as the stand-ins use it */
int GdipCreateBitmapFromScan0(int width, int height, int stride, int format, void *scan0, void **bitmap);
int GdipGetImageGraphicsContext(void *image, void **graphics);
int GdipDeleteGraphics(void *graphics);
int GdipDrawImageRectRect(void *graphics, void *image, float dx, float dy, float dw, float dh, float sx, float sy, float sw, float sh, int unit, void *attributes, void *callback, void *data);
int GdipSetCompositingMode(void *graphics, int mode);
int GdipCreateSolidFill(uint32_t argb, void **brush);
int GdipDeleteBrush(void *brush);
int GdipFillRectangleI(void *graphics, void *brush, int x, int y, int width, int height);
int GdipBitmapLockBits(void *bitmap, const GpRect *rect, unsigned flags, int format, BitmapData *data);
int GdipBitmapUnlockBits(void *bitmap, BitmapData *data);
int GdipCreateBitmapFromFile(const uint16_t *file, void **bitmap);
int GdipGetImageWidth(void *image, unsigned *width);
int GdipGetImageHeight(void *image, unsigned *height);
int GdipDisposeImage(void *image);
#define PixelFormat32bppARGB 0x26200A

typedef struct Win {
    intptr_t hwnd;
    int desktop;                 /* one of the desktop's windows, else one of the program's forms */
    int pid, visible, enabled, maximized;
    RECT rect, normal;
    char flags[16], title[1024];
    void *icon;                  /* GpBitmap */
    Window xwin;                 /* desktop: its white window; form: the child that shows its pixels */
    long style, exstyle, owner;  /* what the program set with SetWindowLong */
    struct Win *next;
} Win;

void stub_lock(void);
void stub_unlock(void);
Display *stub_display(void);
Win *find_win(intptr_t hwnd, int create);
void *dc_bitmap(void *dc);
void post_to_program(int msg, intptr_t wparam, intptr_t lparam);
void desktop_close(Win *w);
void desktop_show(Win *w, int visible);
void desktop_maximize(Win *w, int maximized);
intptr_t GetForegroundWindow(void);
void set_foreground(intptr_t hwnd);
