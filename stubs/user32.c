/* Stand-in for user32.dll: keeps each window's state, answers for the desktop's windows as those
 * windows would, and shows the program's layered windows through X. */
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include "stubs.h"

static pthread_mutex_t lock;
static Display *display;  /* this library's own connection, used only under the lock */
static Win *wins;
static intptr_t foreground;
static char *messages[256];

__attribute__((constructor)) static void init(void)
{
    pthread_mutexattr_t attr;
    pthread_mutexattr_init(&attr);
    pthread_mutexattr_settype(&attr, PTHREAD_MUTEX_RECURSIVE);
    pthread_mutex_init(&lock, &attr);
}

void stub_lock(void) { pthread_mutex_lock(&lock); }
void stub_unlock(void) { pthread_mutex_unlock(&lock); }

static int (*other_handler)(Display *, XErrorEvent *);

/* Errors on this connection (a window already gone, a handle that is no X window) are dropped;
 * those of the program's own connection go to its handler. */
static int on_error(Display *d, XErrorEvent *e)
{
    return d == display || !other_handler ? 0 : other_handler(d, e);
}

Display *stub_display(void)
{
    if (!display) {
        display = XOpenDisplay(NULL);
        other_handler = XSetErrorHandler(on_error);
    }
    return display;
}

Win *find_win(intptr_t hwnd, int create)
{
    for (Win *w = wins; w; w = w->next)
        if (w->hwnd == hwnd) return w;
    if (!create) return NULL;
    Win *w = calloc(1, sizeof *w);
    w->hwnd = hwnd; w->enabled = 1; w->next = wins; wins = w;
    return w;
}

void desktop_close(Win *w)
{
    if (w->xwin) XDestroyWindow(stub_display(), w->xwin);
    for (Win **p = &wins; *p; p = &(*p)->next)
        if (*p == w) { *p = w->next; break; }
    if (foreground == w->hwnd) foreground = 0;
    post_to_program(0x404, 0, w->hwnd);
    free(w);
}

void desktop_show(Win *w, int visible)
{
    w->visible = visible;
    if (visible) XMapWindow(stub_display(), w->xwin); else XUnmapWindow(stub_display(), w->xwin);
    post_to_program(0x40A, visible, w->hwnd);
}

/* Maximized covers the screen; restoring gives back the rectangle it had before. */
void desktop_maximize(Win *w, int maximized)
{
    if (maximized && !w->maximized) {
        w->normal = w->rect;
        w->rect = (RECT){0, 0, DisplayWidth(stub_display(), 0), DisplayHeight(stub_display(), 0)};
    } else if (!maximized && w->maximized) {
        w->rect = w->normal;
    }
    w->maximized = maximized;
    XMoveResizeWindow(stub_display(), w->xwin, w->rect.left, w->rect.top, w->rect.right - w->rect.left, w->rect.bottom - w->rect.top);
    post_to_program(0x405, maximized, w->hwnd);
}

static long style(Win *w)
{
    if (!w->desktop) return w->style;
    long s = 0xC00000 /* caption */ | 0x80000 /* system menu */;
    if (strchr(w->flags, 'n')) s |= 0x20000;
    if (strchr(w->flags, 'x')) s |= 0x10000;
    if (strchr(w->flags, 's')) s |= 0x40000;
    if (w->maximized) s |= 0x1000000;
    if (w->visible) s |= 0x10000000;
    if (!w->enabled) s |= 0x8000000;
    return s;
}

static long exstyle(Win *w)
{
    if (!w->desktop) return w->exstyle;
    return (strchr(w->flags, 'h') ? 0x400 : 0) | (strchr(w->flags, 't') ? 0x8 : 0);
}

int SetWindowLong(intptr_t hwnd, int index, intptr_t value)
{
    stub_lock();
    Win *w = find_win(hwnd, 1);
    long *field = index == -16 ? &w->style : index == -20 ? &w->exstyle : index == -8 ? &w->owner : NULL;
    long old = field ? *field : 0;
    if (field) *field = value;
    stub_unlock();
    return (int)old;
}

int GetWindowLong(intptr_t hwnd, int index)
{
    stub_lock();
    Win *w = find_win(hwnd, 0);
    long value = !w ? 0 : index == -16 ? style(w) : index == -20 ? exstyle(w) : index == -8 ? w->owner : 0;
    stub_unlock();
    return (int)value;
}

int GetWindowRect(intptr_t hwnd, RECT *rect)
{
    stub_lock();
    Win *w = find_win(hwnd, 0);
    if (w) *rect = w->rect;
    stub_unlock();
    return w != NULL;
}

int GetWindowText(intptr_t hwnd, char *text, int size)
{
    stub_lock();
    Win *w = find_win(hwnd, 0);
    snprintf(text, size, "%s", w ? w->title : "");
    stub_unlock();
    return strlen(text);
}

int IsWindowVisible(intptr_t hwnd)
{
    stub_lock();
    Win *w = find_win(hwnd, 0);
    int visible = w && w->visible;
    stub_unlock();
    return visible;
}

int GetWindowThreadProcessId(intptr_t hwnd, int *pid)
{
    stub_lock();
    Win *w = find_win(hwnd, 0);
    if (pid) *pid = w ? w->pid : 0;
    stub_unlock();
    return w ? 1 : 0;
}

void *GetClassLong(intptr_t hwnd, int index)
{
    stub_lock();
    Win *w = find_win(hwnd, 0);
    void *icon = w && (index == -34 || index == -14) ? w->icon : NULL;
    stub_unlock();
    return icon;
}

intptr_t GetForegroundWindow(void) { return foreground; }
void set_foreground(intptr_t hwnd) { foreground = hwnd; }

int GetSystemMetrics(int index)
{
    switch (index) {
    case 4: return 23;  /* SM_CYCAPTION */
    case 7: return 3;   /* SM_CXDLGFRAME */
    }
    return 0;
}

/* The same string always gives the same number, from 0xC000 up. */
int RegisterWindowMessage(const char *name)
{
    stub_lock();
    int i = 0;
    while (messages[i] && strcmp(messages[i], name)) i++;
    if (!messages[i]) messages[i] = strdup(name);
    stub_unlock();
    return 0xC000 + i;
}

/* A desktop window answers what the program sends as that window would; every message is shown on
 * standard error. Move and size loops, the system menu, context help and frame removal end here. */
intptr_t SendMessage(intptr_t hwnd, int msg, intptr_t wparam, intptr_t lparam)
{
    intptr_t result = 0;
    stub_lock();
    Win *w = find_win(hwnd, 0);
    if (w && w->desktop) {
        fprintf(stderr, "desktop: window %ld message 0x%X wParam 0x%lX lParam 0x%lX\n", (long)hwnd, msg, (long)wparam, (long)lparam);
        if (msg == 0x7F || msg == 0x37) result = (intptr_t)w->icon;            /* WM_GETICON, WM_QUERYDRAGICON */
        else if (msg == 0xA3) desktop_maximize(w, !w->maximized);             /* WM_NCLBUTTONDBLCLK */
        else if (msg == 0x112 && (wparam & 0xFFF0) == 0xF060) desktop_close(w); /* SC_CLOSE */
        else if (msg == 0x112 && (wparam & 0xFFF0) == 0xF020) desktop_show(w, 0); /* SC_MINIMIZE */
        XFlush(stub_display());
    }
    stub_unlock();
    return result;
}

intptr_t SendMessageTimeout(intptr_t hwnd, int msg, intptr_t wparam, intptr_t lparam, int flags, int timeout, intptr_t *result)
{
    intptr_t r = SendMessage(hwnd, msg, wparam, lparam);
    if (result) *result = r;
    return 1;
}

/* Places the form's X window at the given position and size and shows the source pixels on a
 * child window, which takes no input of its own so the form still gets the mouse. */
int UpdateLayeredWindow(intptr_t hwnd, void *dst, POINT *pos, POINT *size, void *src, POINT *srcpos, int key, void *blend, int flags)
{
    if (size->x <= 0 || size->y <= 0) return 0;
    stub_lock();
    Display *d = stub_display();
    Win *w = find_win(hwnd, 1);
    w->rect = (RECT){pos->x, pos->y, pos->x + size->x, pos->y + size->y};
    Window root, parent, *children;
    unsigned count;
    if (XQueryTree(d, hwnd, &root, &parent, &children, &count)) {
        if (children) XFree(children);
        if (parent != root) XMoveResizeWindow(d, parent, pos->x, pos->y, size->x, size->y);
        XResizeWindow(d, hwnd, size->x, size->y);
        if (!w->xwin) {
            w->xwin = XCreateSimpleWindow(d, hwnd, 0, 0, size->x, size->y, 0, 0, 0);
            XMapWindow(d, w->xwin);
        }
        XResizeWindow(d, w->xwin, size->x, size->y);
        BitmapData data;
        GpRect rect = {srcpos->x, srcpos->y, size->x, size->y};
        void *bitmap = dc_bitmap(src);
        if (bitmap && GdipBitmapLockBits(bitmap, &rect, 1, PixelFormat32bppARGB, &data) == 0) {
            int depth = DefaultDepth(d, 0);
            char *pixels = malloc((size_t)size->x * size->y * 4);
            for (int y = 0; y < size->y; y++)
                for (int x = 0; x < size->x; x++) {
                    unsigned char *p = (unsigned char *)data.scan0 + y * data.stride + x * 4, *q = (unsigned char *)pixels + (y * size->x + x) * 4;
                    for (int c = 0; c < 3; c++) q[c] = p[c] * p[3] / 255;  /* over black */
                    q[3] = 0;
                }
            GdipBitmapUnlockBits(bitmap, &data);
            XImage *image = XCreateImage(d, DefaultVisual(d, 0), depth, ZPixmap, 0, pixels, size->x, size->y, 32, 0);
            Pixmap pixmap = XCreatePixmap(d, w->xwin, size->x, size->y, depth);
            XPutImage(d, pixmap, DefaultGC(d, 0), image, 0, 0, 0, 0, size->x, size->y);
            XSetWindowBackgroundPixmap(d, w->xwin, pixmap);
            XClearWindow(d, w->xwin);
            XFreePixmap(d, pixmap);
            XDestroyImage(image);
        }
    }
    XFlush(d);
    stub_unlock();
    return 1;
}

int AnimateWindow(intptr_t hwnd, int time, int flags) { return 1; }
int ReleaseCapture(void) { return 1; }
int SetWindowPos(intptr_t hwnd, int after, int x, int y, int cx, int cy, unsigned flags) { return 1; }
intptr_t SetWindowRgn(intptr_t hwnd, intptr_t region, int redraw) { return 1; }
