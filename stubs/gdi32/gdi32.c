/*
 * Stand-in for the seven gdi32 calls of 012_MoreGDI's GraphicHoleAPI, for Mono on Linux (built as
 * stubs/lib/libgdi32.so; the part's config maps gdi32 to it). Mono's Graphics.GetHdc hands out the
 * libgdiplus graphics itself as the device context, so drawing goes to libgdiplus on it for real.
 * While the device context is handed out, libgdiplus refuses drawing on it, so each call gives it
 * back for the time it draws and takes it out again after.
 * Regions, brushes and pens are handles into a small table; colours are COLORREF (0x00BBGGRR).
 */
#include <dlfcn.h>
#include <stdlib.h>
#include <string.h>

typedef struct { int x, y; } POINT;
enum { FREE, REGION, BRUSH, PEN };
typedef struct { int kind; unsigned colour; int width; int mode; int count; POINT *points; } OBJECT;

#define MAXOBJECTS 256
#define STOCK_PEN 1
static OBJECT objects[MAXOBJECTS] = {[STOCK_PEN] = {PEN, 0, 1, 0, 0, 0}};
/* The pen selected into each device context that has drawn so far. */
static struct { void *dc; int pen; } selected[64];

static void *gdiplus(const char *name)
{
	static void *lib;
	if (!lib)
		lib = dlopen("libgdiplus.so.0", RTLD_LAZY);
	return lib ? dlsym(lib, name) : 0;
}

/* Runs one libgdiplus drawing call on the graphics behind dc. */
static int on_graphics(void *dc, int (*draw)(void *, void *, const void *, int, int), void *tool, const void *points, int count, int mode)
{
	int (*release)(void *, void *) = gdiplus("GdipReleaseDC");
	int (*get)(void *, void **) = gdiplus("GdipGetDC");
	void *again;
	release(dc, dc);
	int status = draw(dc, tool, points, count, mode);
	get(dc, &again);
	return status == 0;
}

static unsigned argb(unsigned colorref)
{
	return 0xFF000000u | (colorref & 0xFF) << 16 | (colorref & 0xFF00) | (colorref >> 16 & 0xFF);
}

static int add(OBJECT o)
{
	for (int h = STOCK_PEN + 1; h < MAXOBJECTS; h++)
		if (objects[h].kind == FREE) {
			objects[h] = o;
			return h;
		}
	return 0;
}

static int is(int h, int kind)
{
	return h > 0 && h < MAXOBJECTS && objects[h].kind == kind;
}

static int *pen_of(void *dc)
{
	for (int i = 0; i < 64; i++)
		if (selected[i].dc == dc || !selected[i].dc) {
			if (!selected[i].dc)
				selected[i].dc = dc, selected[i].pen = STOCK_PEN;
			return &selected[i].pen;
		}
	return &selected[0].pen;
}

int CreatePolygonRgn(const POINT *points, int count, int mode)
{
	if (count < 3)
		return 0;
	POINT *copy = malloc(count * sizeof *copy);
	memcpy(copy, points, count * sizeof *copy);
	return add((OBJECT){REGION, 0, 0, mode, count, copy});
}

int CreateSolidBrush(unsigned colour)
{
	return add((OBJECT){BRUSH, colour, 0, 0, 0, 0});
}

int CreatePen(int style, int width, unsigned colour)
{
	return add((OBJECT){PEN, colour, width < 1 ? 1 : width, style, 0, 0});
}

int SelectObject(void *dc, int h)
{
	if (!is(h, PEN))
		return 0;
	int *pen = pen_of(dc), previous = *pen;
	*pen = h;
	return previous;
}

int DeleteObject(int h)
{
	if (h == STOCK_PEN || !(is(h, REGION) || is(h, BRUSH) || is(h, PEN)))
		return 0;
	for (int i = 0; i < 64; i++)
		if (selected[i].dc && selected[i].pen == h)
			return 0; /* still selected */
	free(objects[h].points);
	objects[h] = (OBJECT){FREE};
	return 1;
}

int FillRgn(void *dc, int region, int brush)
{
	int (*create)(unsigned, void **) = gdiplus("GdipCreateSolidFill");
	void *fill = gdiplus("GdipFillPolygonI");
	int (*release)(void *) = gdiplus("GdipDeleteBrush");
	void *fillbrush;
	if (!is(region, REGION) || !is(brush, BRUSH) || !create || create(argb(objects[brush].colour), &fillbrush))
		return 0;
	/* ALTERNATE (1) and WINDING (2) are gdiplus's FillModeAlternate (0) and FillModeWinding (1). */
	int done = on_graphics(dc, fill, fillbrush, objects[region].points, objects[region].count, objects[region].mode == 2);
	release(fillbrush);
	return done;
}

int Polyline(void *dc, const POINT *points, int count)
{
	int (*create)(unsigned, float, int, void **) = gdiplus("GdipCreatePen1");
	void *draw = gdiplus("GdipDrawLinesI");
	int (*release)(void *) = gdiplus("GdipDeletePen");
	OBJECT *pen = &objects[*pen_of(dc)];
	void *drawpen;
	if (count < 2 || !create || create(argb(pen->colour), pen->width, 2 /* UnitPixel */, &drawpen))
		return 0;
	int done = on_graphics(dc, draw, drawpen, points, count, 0);
	release(drawpen);
	return done;
}
