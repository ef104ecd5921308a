/* Stand-in for gdi32.dll and psapi.dll, drawing with libgdiplus. An HDC is a GpGraphics made on a
 * placeholder bitmap; SelectObject points it at the selected GpBitmap, so that Graphics.FromHdc
 * draws into that bitmap too. */
#include <stdlib.h>
#include <malloc.h>
#include "stubs.h"

typedef struct Dc { void *dc, *bitmap, *graphics; struct Dc *next; } Dc;
static Dc *dcs;
static long image_offset = -1;  /* where a GpGraphics keeps its image */

static Dc *find_dc(void *dc)
{
    for (Dc *d = dcs; d; d = d->next)
        if (d->dc == dc) return d;
    return NULL;
}

/* libgdiplus leaves an image unscaled when only one of its sides changes size; a hair more on the
 * other side makes it scale. */
static int draw(void *graphics, void *bitmap, int x, int y, int width, int height, int sx, int sy, int swidth, int sheight)
{
    float w = width, h = height;
    if (width == swidth && height != sheight) w += 0.001f;
    if (height == sheight && width != swidth) h += 0.001f;
    return GdipDrawImageRectRect(graphics, bitmap, x, y, w, h, sx, sy, swidth, sheight, 2 /* pixels */, NULL, NULL, NULL);
}

void *dc_bitmap(void *dc)
{
    Dc *d = find_dc(dc);
    return d ? d->bitmap : NULL;
}

void *CreateCompatibleDC(void *hdc)
{
    void *bitmap = NULL, *graphics = NULL;
    GdipCreateBitmapFromScan0(1, 1, 0, PixelFormat32bppARGB, NULL, &bitmap);
    GdipGetImageGraphicsContext(bitmap, &graphics);
    if (image_offset < 0)
        for (long i = 0; i + sizeof(void *) <= malloc_usable_size(graphics); i += sizeof(void *))
            if (*(void **)((char *)graphics + i) == bitmap) { image_offset = i; break; }
    stub_lock();
    Dc *d = calloc(1, sizeof *d);
    d->dc = graphics; d->bitmap = bitmap; d->next = dcs; dcs = d;
    stub_unlock();
    return graphics;
}

void *SelectObject(void *dc, void *bitmap)
{
    stub_lock();
    Dc *d = find_dc(dc);
    void *old = NULL;
    if (d) {
        old = d->bitmap;
        d->bitmap = bitmap;
        if (d->graphics) GdipDeleteGraphics(d->graphics);
        GdipGetImageGraphicsContext(bitmap, &d->graphics);
        if (image_offset >= 0) *(void **)((char *)dc + image_offset) = bitmap;
    }
    stub_unlock();
    return old;
}

/* Only BLACKNESS, which clears to transparent black, is asked for. */
int BitBlt(void *dc, int x, int y, int width, int height, void *src, int sx, int sy, unsigned rop)
{
    stub_lock();
    Dc *d = find_dc(dc);
    int ok = d && rop == 0x42;
    if (ok) {
        void *brush;
        GdipSetCompositingMode(d->graphics, 1 /* source copy */);
        GdipCreateSolidFill(0, &brush);
        GdipFillRectangleI(d->graphics, brush, x, y, width, height);
        GdipDeleteBrush(brush);
        GdipSetCompositingMode(d->graphics, 0);
    }
    stub_unlock();
    return ok;
}

int GdiAlphaBlend(void *dc, int x, int y, int width, int height, void *src, int sx, int sy, int swidth, int sheight, uint32_t blend)
{
    stub_lock();
    Dc *d = find_dc(dc), *s = find_dc(src);
    int ok = d && s && draw(d->graphics, s->bitmap, x, y, width, height, sx, sy, swidth, sheight) == 0;
    stub_unlock();
    return ok;
}

int EmptyWorkingSet(void *process) { return 1; }
