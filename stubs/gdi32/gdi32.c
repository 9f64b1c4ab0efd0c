/*
 * Stands in for the Windows gdi32 and shell32 functions that FormMain and IISaveFileDialog
 * declare, on top of libgdiplus (Mono's System.Drawing). Under Mono an HBITMAP from
 * Bitmap.GetHbitmap (and one given to Image.FromHbitmap) is a libgdiplus GpBitmap*, and an HDC
 * from Graphics.GetHdc is the libgdiplus GpGraphics*. Memory DCs, brushes and fonts made here
 * are small numbered handles; a DIB section is a GpBitmap* so Image.FromHbitmap can copy it.
 * Built by gdi32.targets and mapped to "gdi32" and "shell32.dll" with <dllmap> in App.config.
 */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

typedef int GpStatus;
typedef struct { float X, Y, Width, Height; } RectF;

/* The libgdiplus flat API used here (no header is installed with the library). */
GpStatus GdipBitmapGetPixel(void *bitmap, int x, int y, uint32_t *argb);
GpStatus GdipBitmapSetPixel(void *bitmap, int x, int y, uint32_t argb);
GpStatus GdipCreateBitmapFromScan0(int width, int height, int stride, int format, void *scan0, void **bitmap);
GpStatus GdipDisposeImage(void *image);
GpStatus GdipGetImageWidth(void *image, unsigned *width);
GpStatus GdipGetImageHeight(void *image, unsigned *height);
GpStatus GdipCreateFontFamilyFromName(const uint16_t *name, void *collection, void **family);
GpStatus GdipGetGenericFontFamilySansSerif(void **family);
GpStatus GdipDeleteFontFamily(void *family);
GpStatus GdipGetEmHeight(void *family, int style, uint16_t *height);
GpStatus GdipGetCellAscent(void *family, int style, uint16_t *ascent);
GpStatus GdipGetCellDescent(void *family, int style, uint16_t *descent);
GpStatus GdipCreateFont(void *family, float emSize, int style, int unit, void **font);
GpStatus GdipDeleteFont(void *font);
GpStatus GdipCreateSolidFill(uint32_t argb, void **brush);
GpStatus GdipDeleteBrush(void *brush);
GpStatus GdipGetImageGraphicsContext(void *image, void **graphics);
GpStatus GdipDeleteGraphics(void *graphics);
GpStatus GdipDrawImageI(void *graphics, void *image, int x, int y);
GpStatus GdipGetDC(void *graphics, void **hdc);
GpStatus GdipReleaseDC(void *graphics, void *hdc);
GpStatus GdipMeasureString(void *graphics, const uint16_t *text, int length, void *font, const RectF *layout, void *format, RectF *box, int *fitted, int *lines);
GpStatus GdipStringFormatGetGenericTypographic(void **format);
GpStatus GdipDrawString(void *graphics, const uint16_t *text, int length, void *font, const RectF *layout, void *format, void *brush);

#define PIXEL_FORMAT_32BPP_ARGB 0x26200A
#define UNIT_PIXEL 2
#define SRCCOPY 0xCC0020
#define CLR_INVALID 0xFFFFFFFFu
#define OPAQUE 2

enum { OBJ_DC = 1, OBJ_BITMAP, OBJ_BRUSH, OBJ_FONT };

/* One GDI object: a DC (with what is selected into it), a bitmap, a brush or a font. */
typedef struct Obj {
	int type;
	intptr_t handle;
	struct Obj *next;
	intptr_t bitmap, brush, font;   /* DC: selected objects (handles) */
	void *graphics;                 /* DC: the GpGraphics* of a Graphics.GetHdc DC */
	uint32_t textColor;             /* DC: COLORREF */
	int bkMode;                     /* DC */
	void *bits;                     /* bitmap: pixels of a DIB section, NULL for adopted ones */
	uint32_t pattern[64];           /* brush: 8x8 ARGB */
	int height, weight, italic, underline; /* font */
	char face[32];
} Obj;

static Obj *objects;
static intptr_t lastHandle = 0x1000;
/* State of the Graphics.GetHdc DC most recently seen; such a DC lives only until ReleaseHdc. */
static Obj graphicsDC;

static Obj *find(intptr_t handle, int type)
{
	Obj *o;
	for (o = objects; o; o = o->next)
		if (o->handle == handle && o->type == type)
			return o;
	return NULL;
}

static Obj *add(int type, intptr_t handle)
{
	Obj *o = calloc(1, sizeof(Obj));
	o->type = type;
	o->handle = handle ? handle : ++lastHandle;
	o->next = objects;
	objects = o;
	return o;
}

static void removeObj(Obj *o)
{
	Obj **p;
	for (p = &objects; *p != o; p = &(*p)->next)
		;
	*p = o->next;
	free(o);
}

/* A DC made here, or the state kept for a GpGraphics* handed over as HDC (any other pointer). */
static Obj *dcOf(intptr_t hdc)
{
	Obj *dc = find(hdc, OBJ_DC);
	if (dc || hdc <= lastHandle)
		return dc;
	if (graphicsDC.handle != hdc) {
		memset(&graphicsDC, 0, sizeof graphicsDC);
		graphicsDC.type = OBJ_DC;
		graphicsDC.handle = hdc;
		graphicsDC.graphics = (void *)hdc;
		graphicsDC.bkMode = OPAQUE;
	}
	return &graphicsDC;
}

/* The GpBitmap* selected into a memory DC, with its size. */
static void *bitmapOf(intptr_t hdc, unsigned *w, unsigned *h)
{
	Obj *dc = find(hdc, OBJ_DC);
	void *bmp = dc && find(dc->bitmap, OBJ_BITMAP) ? (void *)dc->bitmap : NULL;
	if (bmp) {
		GdipGetImageWidth(bmp, w);
		GdipGetImageHeight(bmp, h);
	}
	return bmp;
}

static uint32_t argbToColorref(uint32_t argb)
{
	return ((argb >> 16) & 0xFF) | (argb & 0xFF00) | ((argb & 0xFF) << 16);
}

static uint32_t colorrefToArgb(uint32_t cr)
{
	return 0xFF000000u | ((cr & 0xFF) << 16) | (cr & 0xFF00) | ((cr >> 16) & 0xFF);
}

intptr_t CreateCompatibleDC(intptr_t hdc)
{
	return add(OBJ_DC, 0)->handle;
}

/* BITMAPINFOHEADER as far as it is read: biSize, biWidth, biHeight. */
typedef struct { int32_t biSize, biWidth, biHeight; } BitmapInfo;

/* Pixels are kept 32-bit top-down (alpha always opaque), whatever biBitCount asks. */
intptr_t CreateDIBSection(intptr_t hdc, const BitmapInfo *bi, unsigned usage, void **bits, intptr_t section, unsigned offset)
{
	int w = bi->biWidth, h = abs(bi->biHeight), i;
	uint32_t *pixels;
	void *bmp = NULL;
	if (w <= 0 || h <= 0)
		return 0;
	pixels = malloc((size_t)w * h * 4);
	for (i = 0; i < w * h; i++)
		pixels[i] = 0xFF000000u;
	if (GdipCreateBitmapFromScan0(w, h, w * 4, PIXEL_FORMAT_32BPP_ARGB, pixels, &bmp) != 0) {
		free(pixels);
		return 0;
	}
	add(OBJ_BITMAP, (intptr_t)bmp)->bits = pixels;
	if (bits)
		*bits = pixels;
	return (intptr_t)bmp;
}

/*
 * Selects a bitmap, brush or font and returns the one it replaces. A pointer not made here,
 * selected into a memory DC, is a GpBitmap* from Bitmap.GetHbitmap: it is adopted, so that
 * DeleteObject frees it as Windows would. Deleted handles select nothing.
 */
intptr_t SelectObject(intptr_t hdc, intptr_t h)
{
	Obj *dc = dcOf(hdc);
	intptr_t old;
	if (!dc || !h)
		return 0;
	if (find(h, OBJ_BRUSH)) {
		old = dc->brush;
		dc->brush = h;
	} else if (find(h, OBJ_FONT)) {
		old = dc->font;
		dc->font = h;
	} else if (!dc->graphics && h > lastHandle) {
		if (!find(h, OBJ_BITMAP))
			add(OBJ_BITMAP, h);
		old = dc->bitmap;
		dc->bitmap = h;
	} else
		return 0;
	return old;
}

int BitBlt(intptr_t hdcDest, int x, int y, int w, int h, intptr_t hdcSrc, int sx, int sy, uint32_t rop)
{
	unsigned dw, dh, sw, sh;
	void *dst = bitmapOf(hdcDest, &dw, &dh), *src = bitmapOf(hdcSrc, &sw, &sh);
	int i, j;
	uint32_t argb;
	if (!dst || !src || rop != SRCCOPY)
		return 0;
	for (j = 0; j < h; j++)
		for (i = 0; i < w; i++)
			if (x + i >= 0 && y + j >= 0 && x + i < (int)dw && y + j < (int)dh &&
			    GdipBitmapGetPixel(src, sx + i, sy + j, &argb) == 0)
				GdipBitmapSetPixel(dst, x + i, y + j, argb | 0xFF000000u);
	return 1;
}

/* Drawing here is never batched, so there is nothing to flush. */
int GdiFlush(void)
{
	return 1;
}

/* Copies the top-left 8x8 pixels of the bitmap into the brush. */
intptr_t CreatePatternBrush(intptr_t hbm)
{
	Obj *brush;
	int i;
	if (!hbm)
		return 0;
	brush = add(OBJ_BRUSH, 0);
	for (i = 0; i < 64; i++)
		if (GdipBitmapGetPixel((void *)hbm, i % 8, i / 8, &brush->pattern[i]) != 0)
			brush->pattern[i] = 0;
	return brush->handle;
}

uint32_t GetPixel(intptr_t hdc, int x, int y)
{
	unsigned w, h;
	uint32_t argb;
	void *bmp = bitmapOf(hdc, &w, &h);
	if (!bmp || x < 0 || y < 0 || x >= (int)w || y >= (int)h || GdipBitmapGetPixel(bmp, x, y, &argb) != 0)
		return CLR_INVALID;
	return argbToColorref(argb);
}

/*
 * Fills the 4-connected area around (x, y) with the selected brush (white if none, the DC's
 * default): type 1 (FLOODFILLSURFACE) fills pixels of colour cr, type 0 (FLOODFILLBORDER) fills
 * up to pixels of colour cr. The area is found first, then painted, so the brush's own colours
 * don't extend it. The pattern is aligned to the bitmap's top-left corner.
 */
int ExtFloodFill(intptr_t hdc, int x, int y, uint32_t cr, unsigned type)
{
	unsigned w, h;
	void *bmp = bitmapOf(hdc, &w, &h);
	Obj *brush = dcOf(hdc) ? find(dcOf(hdc)->brush, OBJ_BRUSH) : NULL;
	uint32_t argb;
	unsigned char *inside;
	int *stack, top = 0, p, n;
	if (!bmp || x < 0 || y < 0 || x >= (int)w || y >= (int)h)
		return 0;
	inside = calloc((size_t)w * h, 1);
	stack = malloc(sizeof(int) * w * h);
	for (p = 0; p < (int)(w * h); p++) {
		GdipBitmapGetPixel(bmp, p % w, p / w, &argb);
		inside[p] = (argbToColorref(argb) == cr) == (type == 1) ? 1 : 0;
	}
	n = y * w + x;
	if (inside[n]) {
		inside[n] = 2;
		stack[top++] = n;
	}
	while (top > 0) {
		int q = stack[--top], qx = q % w, qy = q / w;
		int next[4] = { qx > 0 ? q - 1 : -1, qx < (int)w - 1 ? q + 1 : -1,
		                qy > 0 ? q - (int)w : -1, qy < (int)h - 1 ? q + (int)w : -1 };
		for (n = 0; n < 4; n++)
			if (next[n] >= 0 && inside[next[n]] == 1) {
				inside[next[n]] = 2;
				stack[top++] = next[n];
			}
	}
	for (p = 0; p < (int)(w * h); p++)
		if (inside[p] == 2)
			GdipBitmapSetPixel(bmp, p % w, p / w,
				0xFF000000u | (brush ? brush->pattern[(p / w % 8) * 8 + p % w % 8] : 0xFFFFFF));
	free(stack);
	free(inside);
	return 1;
}

/* Unknown, foreign-DC or already deleted handles are left alone (FALSE). */
int DeleteObject(intptr_t h)
{
	Obj *o = find(h, OBJ_BITMAP);
	if (o) {
		GdipDisposeImage((void *)o->handle);
		free(o->bits);
	} else if (!(o = find(h, OBJ_BRUSH)) && !(o = find(h, OBJ_FONT)))
		return 0;
	removeObj(o);
	return 1;
}

int DeleteDC(intptr_t hdc)
{
	Obj *dc = find(hdc, OBJ_DC);
	if (!dc)
		return 0;
	removeObj(dc);
	return 1;
}

/* Keeps what TextOutW honours: height, weight, italic, underline and face name. */
int CreateFontA(int height, int width, int escapement, int orientation, int weight, unsigned italic,
                unsigned underline, unsigned strikeOut, unsigned charSet, unsigned outPrecision,
                unsigned clipPrecision, unsigned quality, unsigned pitchAndFamily, const char *face)
{
	Obj *font = add(OBJ_FONT, 0);
	font->height = height;
	font->weight = weight;
	font->italic = italic != 0;
	font->underline = underline != 0;
	if (face)
		strncpy(font->face, face, sizeof font->face - 1);
	return (int)font->handle;
}

uint32_t SetTextColor(intptr_t hdc, uint32_t cr)
{
	Obj *dc = dcOf(hdc);
	uint32_t old;
	if (!dc)
		return CLR_INVALID;
	old = dc->textColor;
	dc->textColor = cr;
	return old;
}

/* Only recorded: TextOutW draws no background. */
int SetBkMode(intptr_t hdc, int mode)
{
	Obj *dc = dcOf(hdc);
	int old;
	if (!dc)
		return 0;
	old = dc->bkMode;
	dc->bkMode = mode;
	return old;
}

/*
 * Mono passes a Declare's String as VB's VBByRefStr, which it writes as UTF-8 even for a Unicode
 * Declare; this turns at most max UTF-16 units of it back into UTF-16.
 */
static int utf8ToUtf16(const unsigned char *s, uint16_t *out, int max)
{
	int n = 0, extra;
	uint32_t c;
	while (*s && n < max) {
		c = *s++;
		extra = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
		c &= extra ? 0x3F >> extra : 0x7F;
		while (extra-- > 0 && (*s & 0xC0) == 0x80)
			c = c << 6 | (*s++ & 0x3F);
		if (c >= 0x10000 && n + 1 < max) {
			out[n++] = 0xD800 | ((c - 0x10000) >> 10);
			c = 0xDC00 | (c & 0x3FF);
		}
		out[n++] = c;
	}
	return n;
}

/*
 * Draws the text with its top-left corner at (x, y) on a Graphics.GetHdc DC, in the selected font
 * and text colour, without antialiasing: libgdiplus ignores text rendering hints, so the text is
 * drawn into a scratch bitmap first and each pixel becomes the text colour when at least half
 * covered, or stays untouched. A positive font height is the cell height (ascent + descent), a
 * negative one the em height, as in GDI.
 */
int TextOutW(intptr_t hdc, int x, int y, const unsigned char *utf8, int length)
{
	Obj *dc = dcOf(hdc), *f;
	void *family = NULL, *font = NULL, *brush = NULL, *format = NULL, *scratch = NULL, *g = NULL;
	uint16_t face[32], em = 1, ascent = 1, descent = 0, *text;
	int i, j, style, ownFamily, w, h;
	uint32_t argb;
	float size;
	RectF origin = { 0, 0, 0, 0 }, box = { 0, 0, 0, 0 };
	if (!dc || !dc->graphics || length <= 0)
		return 0;
	text = malloc(sizeof(uint16_t) * length);
	length = utf8ToUtf16(utf8, text, length);
	f = find(dc->font, OBJ_FONT);
	for (i = 0; i < 32; i++)
		face[i] = f ? (unsigned char)f->face[i] : 0;
	ownFamily = GdipCreateFontFamilyFromName(face, NULL, &family) == 0;
	if (!ownFamily)
		GdipGetGenericFontFamilySansSerif(&family);
	style = (f && f->weight >= 600 ? 1 : 0) | (f && f->italic ? 2 : 0) | (f && f->underline ? 4 : 0);
	GdipGetEmHeight(family, style, &em);
	GdipGetCellAscent(family, style, &ascent);
	GdipGetCellDescent(family, style, &descent);
	size = !f || f->height == 0 ? 12 : f->height < 0 ? -f->height : (float)f->height * em / (ascent + descent);
	GdipCreateFont(family, size, style, UNIT_PIXEL, &font);
	GdipCreateSolidFill(0xFFFFFFFFu, &brush);
	GdipStringFormatGetGenericTypographic(&format);
	GdipMeasureString(dc->graphics, text, length, font, &origin, format, &box, NULL, NULL);
	w = (int)box.Width + 2;
	h = (int)box.Height + 2;
	if (GdipCreateBitmapFromScan0(w, h, 0, PIXEL_FORMAT_32BPP_ARGB, NULL, &scratch) == 0 &&
	    GdipGetImageGraphicsContext(scratch, &g) == 0) {
		GdipDrawString(g, text, length, font, &origin, format, brush);
		GdipDeleteGraphics(g);
		for (j = 0; j < h; j++)
			for (i = 0; i < w; i++) {
				GdipBitmapGetPixel(scratch, i, j, &argb);
				GdipBitmapSetPixel(scratch, i, j, argb >> 24 >= 128 ? colorrefToArgb(dc->textColor) : 0);
			}
		/* The graphics refuses images while its HDC is out, so it is released around this. */
		GdipReleaseDC(dc->graphics, dc->graphics);
		GdipDrawImageI(dc->graphics, scratch, x, y);
		GdipGetDC(dc->graphics, (void **)&hdc);
	}
	if (scratch)
		GdipDisposeImage(scratch);
	GdipDeleteBrush(brush);
	GdipDeleteFont(font);
	if (ownFamily)
		GdipDeleteFontFamily(family);
	free(text);
	return g != NULL;
}

/* The shell namespace is not rebuilt here: no path becomes a shell item (E_NOTIMPL). */
int SHCreateItemFromParsingName(const uint16_t *path, void *bindContext, const void *riid, void **item)
{
	if (item)
		*item = NULL;
	return (int)0x80004001u;
}
