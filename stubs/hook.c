/* Stand-in for Hook DLL.dll and for the other programs' windows: SetHook opens the named pipe
 * desktop.fifo in the working folder and reads it on a thread of its own. Each line is a command
 * about one window of the desktop, which changes that window and posts to the program's hidden
 * window (the X window named BorderSkinWM) the message a real hook would. */
#include <errno.h>
#include <fcntl.h>
#include <poll.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>
#include "stubs.h"

#define FIFO "desktop.fifo"
enum { Activated = 0x401, TitleChanged, IconChanged, Closed, MinMax, Sized, Moved, DeActivated, VisibleChanged = 0x40A, EnabledChanged };

static pthread_t reader;
static volatile int running;
static Window program;

static Window find_program(Display *d, Window parent)
{
    Window root, up, *children, found = 0;
    unsigned count;
    char *name = NULL;
    if (XFetchName(d, parent, &name) && name && !strcmp(name, "BorderSkinWM")) {
        if (XQueryTree(d, parent, &root, &up, &children, &count) && count) found = children[0];
        if (children) XFree(children);
    } else if (XQueryTree(d, parent, &root, &up, &children, &count)) {
        for (unsigned i = 0; i < count && !found; i++) found = find_program(d, children[i]);
        if (children) XFree(children);
    }
    if (name) XFree(name);
    return found;
}

void post_to_program(int msg, intptr_t wparam, intptr_t lparam)
{
    Display *d = stub_display();
    if (!program) program = find_program(d, DefaultRootWindow(d));
    if (!program) return;
    XEvent e = {0};
    e.xclient.type = ClientMessage;
    e.xclient.window = program;
    e.xclient.message_type = XInternAtom(d, "_SWF_PostMessageAtom", False);
    e.xclient.format = 32;
    e.xclient.data.l[0] = program;
    e.xclient.data.l[1] = msg;
    e.xclient.data.l[2] = wparam;
    e.xclient.data.l[3] = lparam;
    XSendEvent(d, program, False, NoEventMask, &e);
    XFlush(d);
}

/* Activating a window deactivates the one that was active before, as Windows does. */
static void activate(Win *w)
{
    intptr_t before = GetForegroundWindow();
    if (before && before != w->hwnd) post_to_program(DeActivated, w->hwnd, before);
    set_foreground(w->hwnd);
    post_to_program(Activated, before, w->hwnd);
}

/* A window's icon is a 32-bit ARGB image whatever file it came from, so the image is drawn into one. */
static void *load_icon(const char *file)
{
    uint16_t wide[1024];
    size_t i = 0;
    for (; file[i] && i < 1023; i++) wide[i] = (unsigned char)file[i];
    wide[i] = 0;
    void *image = NULL, *icon = NULL, *graphics;
    unsigned width, height;
    if (GdipCreateBitmapFromFile(wide, &image) || !image) return NULL;
    GdipGetImageWidth(image, &width);
    GdipGetImageHeight(image, &height);
    GdipCreateBitmapFromScan0(width, height, 0, PixelFormat32bppARGB, NULL, &icon);
    GdipGetImageGraphicsContext(icon, &graphics);
    GdipDrawImageRectRect(graphics, image, 0, 0, width, height, 0, 0, width, height, 2 /* pixels */, NULL, NULL, NULL);
    GdipDeleteGraphics(graphics);
    GdipDisposeImage(image);
    return icon;
}

/* Runs one line of the pipe; a line it does not know is shown on standard error. */
static void desktop_command(const char *line)
{
    char command[32] = "", rest[1024] = "";
    long hwnd = 0;
    int used = 0, x, y, width, height, pid;
    if (sscanf(line, "%31s %ld %n", command, &hwnd, &used) < 2) return;
    snprintf(rest, sizeof rest, "%s", line + used);
    rest[strcspn(rest, "\r\n")] = 0;
    stub_lock();
    Display *d = stub_display();
    Win *w = find_win(hwnd, 0);
    if (!strcmp(command, "open") && !w) {
        char flags[16];
        if (sscanf(rest, "%d %d %d %d %d %15s %n", &pid, &x, &y, &width, &height, flags, &used) >= 6) {
            w = find_win(hwnd, 1);
            w->desktop = 1; w->pid = pid; w->visible = 1;
            w->rect = (RECT){x, y, x + width, y + height};
            snprintf(w->flags, sizeof w->flags, "%s", strcmp(flags, "-") ? flags : "");
            snprintf(w->title, sizeof w->title, "%s", rest + used);
            w->maximized = strchr(w->flags, 'm') != NULL;
            w->normal = w->rect;
            w->xwin = XCreateSimpleWindow(d, DefaultRootWindow(d), x, y, width, height, 0, 0, WhitePixel(d, 0));
            XMapWindow(d, w->xwin);
            activate(w);
        }
    } else if (!w || !w->desktop) {
        fprintf(stderr, "desktop: no window %ld\n", hwnd);
    } else if (!strcmp(command, "activate")) {
        activate(w);
    } else if (!strcmp(command, "deactivate")) {
        if (GetForegroundWindow() == hwnd) set_foreground(0);
        post_to_program(DeActivated, 0, hwnd);
    } else if (!strcmp(command, "title")) {
        snprintf(w->title, sizeof w->title, "%s", rest);
        post_to_program(TitleChanged, 0, hwnd);
    } else if (!strcmp(command, "icon")) {
        w->icon = load_icon(rest);
        post_to_program(IconChanged, 0, hwnd);
    } else if (!strcmp(command, "move") && sscanf(rest, "%d %d %d %d", &x, &y, &width, &height) == 4) {
        int sized = width != w->rect.right - w->rect.left || height != w->rect.bottom - w->rect.top;
        w->rect = (RECT){x, y, x + width, y + height};
        XMoveResizeWindow(d, w->xwin, x, y, width, height);
        post_to_program(sized ? Sized : Moved, 0, hwnd);
    } else if (!strcmp(command, "maximize") || !strcmp(command, "restore")) {
        desktop_maximize(w, command[0] == 'm');
    } else if (!strcmp(command, "show") || !strcmp(command, "hide")) {
        desktop_show(w, command[0] == 's');
    } else if (!strcmp(command, "enable") || !strcmp(command, "disable")) {
        w->enabled = command[0] == 'e';
        post_to_program(EnabledChanged, w->enabled, hwnd);
    } else if (!strcmp(command, "close")) {
        desktop_close(w);
    } else {
        fprintf(stderr, "desktop: unknown command %s\n", line);
    }
    XFlush(d);
    stub_unlock();
}

static void *read_pipe(void *unused)
{
    int fd = open(FIFO, O_RDWR);  /* also a writer, so the pipe never reads as ended */
    char buffer[4096];
    size_t length = 0;
    struct pollfd p = {fd, POLLIN, 0};
    while (running) {
        if (poll(&p, 1, 100) <= 0) continue;
        ssize_t n = read(fd, buffer + length, sizeof buffer - 1 - length);
        if (n <= 0) continue;
        length += n;
        buffer[length] = 0;
        char *end;
        while ((end = strchr(buffer, '\n'))) {
            *end = 0;
            desktop_command(buffer);
            length -= end + 1 - buffer;
            memmove(buffer, end + 1, length + 1);
        }
        if (length == sizeof buffer - 1) length = 0;
    }
    close(fd);
    return NULL;
}

int SetHook(void)
{
    if (running) return 1;
    unlink(FIFO);
    if (mkfifo(FIFO, 0666) != 0) return 0;
    running = 1;
    return pthread_create(&reader, NULL, read_pipe, NULL) == 0;
}

int RemoveHook(void)
{
    if (!running) return 0;
    running = 0;
    pthread_join(reader, NULL);
    unlink(FIFO);
    return 1;
}
