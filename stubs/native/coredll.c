/* Stand-in for the Windows CE system libraries coredll.dll and cellcore.dll, built as
 * libcoredll.so and copied as libcellcore.so beside pocketwindV4.exe. It answers as a desktop
 * with no CE device: no device id, no vibrator, no dial-up connection, a connection manager that
 * reports "connected", and no sound device. AlphaBlend blends for real through the cairo context
 * that libgdiplus keeps behind a Graphics' HDC (the GpGraphics pointer). */
#include <stdint.h>

typedef struct _cairo cairo_t;
typedef struct _cairo_surface cairo_surface_t;
extern cairo_surface_t *cairo_get_target(cairo_t *cr);
extern void cairo_surface_flush(cairo_surface_t *surface);
extern void cairo_save(cairo_t *cr);
extern void cairo_restore(cairo_t *cr);
extern void cairo_rectangle(cairo_t *cr, double x, double y, double w, double h);
extern void cairo_clip(cairo_t *cr);
extern void cairo_translate(cairo_t *cr, double tx, double ty);
extern void cairo_scale(cairo_t *cr, double sx, double sy);
extern void cairo_set_source_surface(cairo_t *cr, cairo_surface_t *surface, double x, double y);
extern void cairo_paint_with_alpha(cairo_t *cr, double alpha);

/* The head of libgdiplus' GpGraphics. */
typedef struct { int backend; cairo_t *ct; } gdip_graphics;

typedef struct { uint8_t BlendOp, BlendFlags, SourceConstantAlpha, AlphaFormat; } BLENDFUNCTION;

int KernelIoControl(int code, void *in, int insize, void *out, int outsize, int *returned)
{
    if (returned) *returned = 0;
    return 0; /* no HAL: not a real device */
}

int NLedGetDeviceInfo(unsigned int id, void *output)
{
    return 0; /* no notification LED, so no vibrator */
}

int NLedSetDevice(unsigned int id, void *info)
{
    return 0;
}

unsigned int RasEnumConnections(void *conns, int *cb, int *count)
{
    if (count) *count = 0; /* no dial-up connection */
    return 0;
}

unsigned int RasHangUp(void *conn)
{
    return 0;
}

int ConnMgrEstablishConnectionSync(void *info, void **connection, int timeout, int *status)
{
    if (connection) *connection = (void *)1;
    if (status) *status = 0x10; /* CONNMGR_STATUS_CONNECTED */
    return 0;                   /* S_OK */
}

int PlaySound(const void *sound, void *module, int flags)
{
    return 1; /* no sound device here: nothing is played */
}

int AlphaBlend(void *hdcDest, int xDest, int yDest, int cxDest, int cyDest,
               void *hdcSrc, int xSrc, int ySrc, int cxSrc, int cySrc, BLENDFUNCTION bf)
{
    cairo_t *dest = ((gdip_graphics *)hdcDest)->ct;
    cairo_surface_t *source = cairo_get_target(((gdip_graphics *)hdcSrc)->ct);
    if (cxSrc <= 0 || cySrc <= 0) return 0;
    cairo_surface_flush(source);
    cairo_save(dest);
    cairo_rectangle(dest, xDest, yDest, cxDest, cyDest);
    cairo_clip(dest);
    cairo_translate(dest, xDest, yDest);
    cairo_scale(dest, (double)cxDest / cxSrc, (double)cyDest / cySrc);
    cairo_set_source_surface(dest, source, -xSrc, -ySrc);
    cairo_paint_with_alpha(dest, bf.SourceConstantAlpha / 255.0);
    cairo_restore(dest);
    return 1;
}
