/* Stand-in for the device's coredll.dll: the four functions that Utility.vb declares from it.
 * Under Mono an HDC from Graphics.GetHdc is libgdiplus's GpGraphics, whose second member (after
 * an int) is its cairo context, so BitBlt and AlphaBlend paint one cairo surface into another.
 * The device shell's icon extraction is not rebuilt: ExtractIconEx finds no icon. */
#include <stdint.h>

typedef struct _cairo cairo_t;
typedef struct _cairo_surface cairo_surface_t;
typedef enum { CAIRO_OPERATOR_SOURCE = 1, CAIRO_OPERATOR_OVER = 2 } cairo_operator_t;

cairo_surface_t *cairo_get_target(cairo_t *cr);
void cairo_surface_flush(cairo_surface_t *surface);
void cairo_save(cairo_t *cr);
void cairo_restore(cairo_t *cr);
void cairo_rectangle(cairo_t *cr, double x, double y, double width, double height);
void cairo_clip(cairo_t *cr);
void cairo_set_operator(cairo_t *cr, cairo_operator_t op);
void cairo_set_source_surface(cairo_t *cr, cairo_surface_t *surface, double x, double y);
void cairo_paint(cairo_t *cr);
void cairo_paint_with_alpha(cairo_t *cr, double alpha);

struct gp_graphics { int backend; cairo_t *ct; };

typedef struct { uint8_t BlendOp, BlendFlags, SourceConstantAlpha, AlphaFormat; } BLENDFUNCTION;

/* Paints the w x h rectangle at (xSrc, ySrc) of the source onto (x, y) of the destination. */
static void paint(void *hdc, int x, int y, int w, int h, void *hdcSrc, int xSrc, int ySrc,
                  cairo_operator_t op, double alpha)
{
    cairo_t *dst = ((struct gp_graphics *)hdc)->ct;
    cairo_surface_t *src = cairo_get_target(((struct gp_graphics *)hdcSrc)->ct);

    cairo_surface_flush(src);
    cairo_save(dst);
    cairo_rectangle(dst, x, y, w, h);
    cairo_clip(dst);
    cairo_set_operator(dst, op);
    cairo_set_source_surface(dst, src, x - xSrc, y - ySrc);
    cairo_paint_with_alpha(dst, alpha);
    cairo_restore(dst);
    cairo_surface_flush(cairo_get_target(dst));
}

int BitBlt(void *hdc, int nXDest, int nYDest, int nWidth, int nHeight, void *hdcSrc, int nXSrc,
           int nYSrc, int dwRop)
{
    (void)dwRop; /* SRCCOPY is the only raster operation the program uses */
    if (!hdc || !hdcSrc)
        return 0;
    paint(hdc, nXDest, nYDest, nWidth, nHeight, hdcSrc, nXSrc, nYSrc, CAIRO_OPERATOR_SOURCE, 1.0);
    return 1;
}

int AlphaBlend(void *hdcDest, int xDest, int yDest, int cxDest, int cyDest, void *hdcSrc, int xSrc,
               int ySrc, int cxSrc, int cySrc, BLENDFUNCTION blendFunction)
{
    (void)cxSrc;
    (void)cySrc; /* the program blends at the same size it reads */
    if (!hdcDest || !hdcSrc)
        return 0;
    paint(hdcDest, xDest, yDest, cxDest, cyDest, hdcSrc, xSrc, ySrc, CAIRO_OPERATOR_OVER,
          blendFunction.SourceConstantAlpha / 255.0);
    return 1;
}

int ExtractIconEx(const void *szFileName, int nIconIndex, void **phiconLarge, void **phiconSmall,
                  unsigned int nIcons)
{
    (void)szFileName; (void)nIconIndex; (void)phiconLarge; (void)phiconSmall; (void)nIcons;
    return 0;
}

int DestroyIcon(void *hIcon)
{
    (void)hIcon;
    return 1;
}
