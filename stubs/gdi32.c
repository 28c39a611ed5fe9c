/* gdi32.c - a stand-in, on Linux under Mono, for the host system's GDI drawing surface calls used
 * by the fill tool (PaintAndMore.FloodFill: CreateCompatibleDC, CreateDIBSection, SelectObject,
 * BitBlt, GdiFlush, CreateSolidBrush, GetPixel, ExtFloodFill, DeleteObject, DeleteDC), written from
 * those calls only. It fills for real on the handles Mono gives:
 * - a bitmap handle is a libgdiplus GpBitmap (Bitmap.GetHbitmap gives a clone, Image.FromHbitmap
 *   clones one back), so a DIB section is a GpBitmap made by libgdiplus over a buffer of this
 *   library: 32-bit 0xFFRRGGBB pixels in top-down rows, whatever bit count the header asks for;
 * - DCs and brushes are records of this library, named by small numbers never given out twice, so
 *   a stale handle is only ever unknown; unknown handles are let be and report success.
 * BitBlt between two of its DCs copies pixels; any other BitBlt (Graphics.GetHdc handles, as
 * PrintFormClass passes) goes on unchanged to libgdiplus's own BitBlt. Calls come from one thread.
 * Build: gcc -shared -fPIC -O2 -o libgdi32stub.so stubs/gdi32.c -ldl   (mapped by a dllmap in app.config) */
#include <dlfcn.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

#define SRCCOPY 0xCC0020u
#define ARGB32 0x26200A     /* PixelFormat32bppARGB */
#define RGB32 0x22009       /* PixelFormat32bppRGB */
#define OPAQUE 0xFF000000u  /* the X byte of an RGB32 pixel must be 0xFF, or saved PNGs come out clear */
#define CLR_INVALID (-1)

typedef struct {            /* libgdiplus's BitmapData; it keeps more fields after these, hence the room */
	unsigned w, h;
	int stride, format;
	uint32_t *scan0;
	uintptr_t reserved;
	char more[192];
} BitmapData;

typedef struct {            /* the part of BITMAPINFOHEADER that is read */
	uint32_t size;
	int32_t width, height;
} InfoHeader;

static int (*gpCreate)(int, int, int, int, void *, void **), (*gpDispose)(void *);
static int (*gpWidth)(void *, unsigned *), (*gpHeight)(void *, unsigned *);
static int (*gpLock)(void *, const int *, unsigned, int, BitmapData *), (*gpUnlock)(void *, BitmapData *);
static int (*gpBitBlt)(void *, int, int, int, int, void *, int, int, uint32_t);

/* Finds libgdiplus (the one Mono has loaded already) and the calls used from it. */
static int gdiplus(void)
{
	static void *lib;
	if (lib) return 1;
	if (!(lib = dlopen("libgdiplus.so.0", RTLD_NOW)) && !(lib = dlopen("libgdiplus.so", RTLD_NOW))) return 0;
	gpCreate = dlsym(lib, "GdipCreateBitmapFromScan0");
	gpDispose = dlsym(lib, "GdipDisposeImage");
	gpWidth = dlsym(lib, "GdipGetImageWidth");
	gpHeight = dlsym(lib, "GdipGetImageHeight");
	gpLock = dlsym(lib, "GdipBitmapLockBits");
	gpUnlock = dlsym(lib, "GdipBitmapUnlockBits");
	gpBitBlt = dlsym(lib, "BitBlt");
	if (gpCreate && gpDispose && gpWidth && gpHeight && gpLock && gpUnlock && gpBitBlt) return 1;
	dlclose(lib);
	lib = NULL;
	return 0;
}

enum { DC = 1, BRUSH, DIB, FOREIGN };    /* FOREIGN: a GpBitmap not made here, e.g. from GetHbitmap */
typedef struct Obj {
	struct Obj *next;
	int kind, w, h;
	uintptr_t id;              /* DC, BRUSH: the handle given out */
	void *bmp;                 /* DIB, FOREIGN: the GpBitmap, which is the handle */
	uint32_t *bits;            /* DIB: its pixels */
	uint32_t color;            /* BRUSH: COLORREF 0x00BBGGRR */
	struct Obj *bitmap, *brush;  /* DC: what is selected into it */
} Obj;
static Obj *objs;
static uintptr_t next_id = 0x1000;   /* far below any heap address */

static void *handle(Obj *o) { return o ? (o->kind <= BRUSH ? (void *)o->id : o->bmp) : NULL; }

static Obj *find(void *h, int kind)
{
	for (Obj *o = objs; h && o; o = o->next)
		if (handle(o) == h && (!kind || o->kind == kind)) return o;
	return NULL;
}

static Obj *add(int kind)
{
	Obj *o = calloc(1, sizeof *o);
	if (!o) return NULL;
	o->kind = kind;
	if (kind <= BRUSH) o->id = next_id++;
	o->next = objs;
	return objs = o;
}

/* Frees o (and its GpBitmap) after taking it out of every DC that holds it. */
static void drop(Obj *o)
{
	for (Obj **p = &objs; *p;) {
		if (*p == o) { *p = o->next; continue; }
		if ((*p)->bitmap == o) (*p)->bitmap = NULL;
		if ((*p)->brush == o) (*p)->brush = NULL;
		p = &(*p)->next;
	}
	if (o->kind >= DIB && o->bmp) gpDispose(o->bmp);
	free(o->bits);
	free(o);
}

/* Pixel access to a whole bitmap as 0xAARRGGBB: a DIB's own buffer, else libgdiplus's LockBits. */
typedef struct { Obj *b; uint32_t *px; int stride; BitmapData bd; } Pixels;   /* stride in pixels */

static int lock(Pixels *p, Obj *b, unsigned mode)    /* mode: 1 read, 3 read and write */
{
	int rect[4] = { 0, 0, b->w, b->h };
	p->b = b;
	if (b->kind == DIB) { p->px = b->bits; p->stride = b->w; return 1; }
	if (gpLock(b->bmp, rect, mode, ARGB32, &p->bd)) return 0;
	p->px = p->bd.scan0;
	p->stride = p->bd.stride / 4;
	return 1;
}

static void unlock(Pixels *p) { if (p->b->kind != DIB) gpUnlock(p->b->bmp, &p->bd); }

static uint32_t swap_rb(uint32_t c) { return (c >> 16 & 0xFF) | (c & 0xFF00) | (c & 0xFF) << 16; }

void *CreateCompatibleDC(void *hdc) { return handle(add(DC)); }

void *CreateSolidBrush(uint32_t color)
{
	Obj *b = add(BRUSH);
	if (b) b->color = color & 0xFFFFFF;
	return handle(b);
}

int GdiFlush(void) { return 1; }

void *CreateDIBSection(void *hdc, const InfoHeader *bih, int usage, void **bits, int section, int offset)
{
	int w = bih ? bih->width : 0, h = bih ? abs(bih->height) : 0;
	Obj *o;
	if (bits) *bits = NULL;
	if (w <= 0 || h <= 0 || !gdiplus() || !(o = add(DIB))) return NULL;
	o->w = w;
	o->h = h;
	if (!(o->bits = malloc((size_t)w * h * 4)) || gpCreate(w, h, w * 4, RGB32, o->bits, &o->bmp)) {
		o->bmp = NULL;
		drop(o);
		return NULL;
	}
	for (size_t i = 0; i < (size_t)w * h; i++) o->bits[i] = OPAQUE;   /* black, as a new section is */
	if (bits) *bits = o->bits;
	return o->bmp;
}

/* Selects a bitmap (own or any other GpBitmap) or a brush; gives back the one it replaces. */
void *SelectObject(void *hdc, void *h)
{
	Obj *d = find(hdc, DC), *o = find(h, 0), **slot, *prev;
	unsigned w, h2;
	if (!d || !h) return NULL;
	if (!o && (uintptr_t)h >= next_id && gdiplus() && !gpWidth(h, &w) && !gpHeight(h, &h2) && (o = add(FOREIGN))) {
		o->bmp = h;
		o->w = w;
		o->h = h2;
	}
	if (!o || o->kind == DC) return NULL;
	slot = o->kind == BRUSH ? &d->brush : &d->bitmap;
	prev = *slot;
	*slot = o;
	return handle(prev);
}

int BitBlt(void *hdst, int x, int y, int w, int h, void *hsrc, int xs, int ys, uint32_t rop)
{
	Obj *dd = find(hdst, DC), *sd = find(hsrc, DC), *d, *s;
	Pixels dp, sp;
	if (!dd || !sd) return gdiplus() ? gpBitBlt(hdst, x, y, w, h, hsrc, xs, ys, rop) : 0;
	if (rop != SRCCOPY || !(d = dd->bitmap) || !(s = sd->bitmap)) return 0;
	if (x < 0) { xs -= x; w += x; x = 0; }
	if (xs < 0) { x -= xs; w += xs; xs = 0; }
	if (y < 0) { ys -= y; h += y; y = 0; }
	if (ys < 0) { y -= ys; h += ys; ys = 0; }
	if (w > d->w - x) w = d->w - x;
	if (w > s->w - xs) w = s->w - xs;
	if (h > d->h - y) h = d->h - y;
	if (h > s->h - ys) h = s->h - ys;
	if (w <= 0 || h <= 0) return 1;
	if (!lock(&dp, d, 3)) return 0;
	if (s == d) sp = dp;
	else if (!lock(&sp, s, 1)) { unlock(&dp); return 0; }
	for (int i = 0; i < h; i++) {
		int r = ys < y ? h - 1 - i : i;   /* within one bitmap, rows go in the order that is safe */
		uint32_t *to = dp.px + (size_t)(y + r) * dp.stride + x;
		memmove(to, sp.px + (size_t)(ys + r) * sp.stride + xs, (size_t)w * 4);
		if (d->kind == DIB) for (int j = 0; j < w; j++) to[j] |= OPAQUE;
	}
	if (s != d) unlock(&sp);
	unlock(&dp);
	return 1;
}

int GetPixel(void *hdc, int x, int y)
{
	Obj *d = find(hdc, DC), *b;
	Pixels p;
	uint32_t c;
	if (!d || !(b = d->bitmap) || x < 0 || y < 0 || x >= b->w || y >= b->h || !lock(&p, b, 1))
		return CLR_INVALID;
	c = swap_rb(p.px[(size_t)y * p.stride + x]) & 0xFFFFFF;
	unlock(&p);
	return c;
}

/* Fills, with the selected brush's colour (white if none), the 4-connected area around (x, y)
 * whose pixels have colour `color` (type 1, FLOODFILLSURFACE) or do not have it (type 0,
 * FLOODFILLBORDER). Each pixel is taken once, from an explicit stack. */
int ExtFloodFill(void *hdc, int x, int y, uint32_t color, int type)
{
	Obj *d = find(hdc, DC), *b;
	Pixels p;
	int ok = 0;
	if (!d || !(b = d->bitmap) || (type != 0 && type != 1) || x < 0 || y < 0 || x >= b->w || y >= b->h)
		return 0;
	unsigned w = b->w, total = w * b->h, n = 0, i;
	uint32_t rgb = swap_rb(color) & 0xFFFFFF, fill = OPAQUE | swap_rb(d->brush ? d->brush->color : 0xFFFFFF);
	unsigned char *seen = calloc(total, 1);
	unsigned *todo = malloc(total * sizeof *todo);
#define PUSH(k) do { unsigned k_ = (k); \
		if (!seen[k_] && ((p.px[k_ / w * p.stride + k_ % w] & 0xFFFFFF) == rgb) == (type == 1)) \
			{ seen[k_] = 1; todo[n++] = k_; } } while (0)
	if (seen && todo && lock(&p, b, 3)) {
		PUSH((unsigned)y * w + x);
		ok = n > 0;
		while (n) {
			i = todo[--n];
			p.px[i / w * p.stride + i % w] = fill;
			if (i % w > 0) PUSH(i - 1);
			if (i % w + 1 < w) PUSH(i + 1);
			if (i >= w) PUSH(i - w);
			if (i + w < total) PUSH(i + w);
		}
		unlock(&p);
	}
#undef PUSH
	free(seen);
	free(todo);
	return ok;
}

int DeleteObject(void *h)
{
	Obj *o = find(h, 0);
	if (o && o->kind != DC) drop(o);   /* 0, stale and unknown values (a DIB's bits pointer) are let be */
	return 1;
}

int DeleteDC(void *hdc)
{
	Obj *d = find(hdc, DC);
	if (d) drop(d);                    /* what it still holds stays, as in GDI */
	return 1;
}
