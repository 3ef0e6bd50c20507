/* Stand-in for the Windows DLLs that MessengerDiscovery 2 declares (user32, gdi32, kernel32,
   winmm, dwmapi, uxtheme, advapi32), mapped to this library by <dllmap> entries in app.config.
   GetPrivateProfileStringW reads INI files for real. ShowWindow shows (0: hides) the window on
   the X display, a form of Mono's through its Control.Visible (so Mono creates its child windows
   and knows it is shown; SW_SHOWNA does not activate the Alert). UpdateLayeredWindow, which Mono
   has no layered windows for, moves and sizes the window to the point and size it is given and
   puts the bitmap on it in a window of our own over Mono's, which the mouse goes through to the
   window's children; it also saves the bitmap as a PNG ($MD_ALERT_PNG_DIR, else $TMPDIR or /tmp,
   file alert-<hwnd>.png). The rest are plain stand-ins that let the callers go on.
   Build: gcc -shared -fPIC -O2 -o stubs/win32/libmdwin32.so stubs/win32/win32.c -ldl -lX11 -lXext */
#define _GNU_SOURCE             /* RTLD_DEFAULT */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <dlfcn.h>
#include <pthread.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <X11/extensions/shape.h>

typedef uint16_t wchar16;
typedef intptr_t H;                 /* handles and integer arguments of any width */
typedef struct { int32_t left, top, right, bottom; } RECT32;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

/* ---- text helpers ------------------------------------------------------------------------ */

/* One code point as UTF-8 into o; returns its length in bytes. */
static int enc8(uint32_t c, char *o)
{
    if (c < 0x80) { o[0] = (char)c; return 1; }
    if (c < 0x800) { o[0] = 0xC0 | (c >> 6); o[1] = 0x80 | (c & 0x3F); return 2; }
    if (c < 0x10000) { o[0] = 0xE0 | (c >> 12); o[1] = 0x80 | ((c >> 6) & 0x3F); o[2] = 0x80 | (c & 0x3F); return 3; }
    o[0] = 0xF0 | (c >> 18); o[1] = 0x80 | ((c >> 12) & 0x3F); o[2] = 0x80 | ((c >> 6) & 0x3F); o[3] = 0x80 | (c & 0x3F);
    return 4;
}

/* The code point at w[*i] (a surrogate pair counts as one), advancing *i. */
static uint32_t next16(const wchar16 *w, int n, int *i)
{
    uint32_t c = w[(*i)++];
    if (c >= 0xD800 && c < 0xDC00 && *i < n && w[*i] >= 0xDC00 && w[*i] < 0xE000)
        c = 0x10000 + ((c - 0xD800) << 10) + (w[(*i)++] - 0xDC00);
    return c;
}

/* UTF-16 -> newly allocated UTF-8 (NULL stays NULL). */
static char *utf8_from16(const wchar16 *s)
{
    if (!s) return NULL;
    int n = 0, i = 0;
    while (s[n]) n++;
    char *out = malloc((size_t)n * 3 + 1), *o = out;
    while (i < n) o += enc8(next16(s, n, &i), o);
    *o = 0;
    return out;
}

/* UTF-16 -> UTF-8 into out[0..size-1], whole characters only, NUL-terminated; returns the count
   of UTF-16 units written. */
static int put_utf8(const wchar16 *w, int units, char *out, int size)
{
    int i = 0, used = 0;
    while (i < units) {
        char one[4];
        int at = i, len = enc8(next16(w, units, &i), one);
        if (used + len > size - 1) { i = at; break; }
        memcpy(out + used, one, len);
        used += len;
    }
    out[used] = 0;
    return i;
}

/* UTF-8 (bytes that are not valid UTF-8 are taken as Latin-1, so ANSI files read too) -> UTF-16
   into out[0..size-1], NUL-terminated; returns the count of units written before the NUL. */
static int utf16_from8(const char *s, wchar16 *out, int size)
{
    const unsigned char *p = (const unsigned char *)s;
    int n = 0;
    if (size <= 0) return 0;
    while (*p) {
        uint32_t c = *p;
        int len = 1;
        if (c >= 0xC2 && c < 0xE0 && (p[1] & 0xC0) == 0x80) { c = ((c & 0x1F) << 6) | (p[1] & 0x3F); len = 2; }
        else if (c >= 0xE0 && c < 0xF0 && (p[1] & 0xC0) == 0x80 && (p[2] & 0xC0) == 0x80) {
            c = ((c & 0x0F) << 12) | ((p[1] & 0x3F) << 6) | (p[2] & 0x3F); len = 3;
        } else if (c >= 0xF0 && c < 0xF5 && (p[1] & 0xC0) == 0x80 && (p[2] & 0xC0) == 0x80 && (p[3] & 0xC0) == 0x80) {
            c = ((c & 0x07) << 18) | ((p[1] & 0x3F) << 12) | ((p[2] & 0x3F) << 6) | (p[3] & 0x3F); len = 4;
        }
        if (c >= 0x10000) {
            if (n + 2 > size - 1) break;
            out[n++] = 0xD800 + ((c - 0x10000) >> 10);
            out[n++] = 0xDC00 + ((c - 0x10000) & 0x3FF);
        } else {
            if (n + 1 > size - 1) break;
            out[n++] = (wchar16)c;
        }
        p += len;
    }
    out[n] = 0;
    return n;
}

static char *trim(char *s)
{
    while (*s && isspace((unsigned char)*s)) s++;
    char *e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Whole file as UTF-8 text: a UTF-8 BOM is skipped, a UTF-16 LE file is converted. */
static char *read_text(const char *path)
{
    FILE *f = fopen(path, "rb");
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    long len = ftell(f);
    fseek(f, 0, SEEK_SET);
    if (len < 0) { fclose(f); return NULL; }
    unsigned char *buf = malloc(len + 2);
    len = (long)fread(buf, 1, len, f);
    fclose(f);
    buf[len] = buf[len + 1] = 0;
    if (len >= 2 && buf[0] == 0xFF && buf[1] == 0xFE) {
        wchar16 *w = malloc(len + 2);
        long n = (len - 2) / 2;
        for (long i = 0; i < n; i++) w[i] = buf[2 + 2 * i] | (buf[3 + 2 * i] << 8);
        w[n] = 0;
        char *t = utf8_from16(w);
        free(w);
        free(buf);
        return t;
    }
    if (len >= 3 && buf[0] == 0xEF && buf[1] == 0xBB && buf[2] == 0xBF) memmove(buf, buf + 3, len - 2);
    return (char *)buf;
}

/* ---- kernel32 ---------------------------------------------------------------------------- */

/* Strings come in one of two forms. A VB Declare passes every String as VBByRefStr, which Mono
   marshals as a UTF-8 copy whatever the CharSet, and afterwards turns the buffer back into a new
   String of the old length (so the reply is written as UTF-8 into the caller's copy, whole
   characters within size bytes). A DllImport with CharSet.Unicode passes UTF-16. The file name
   tells which: it is longer than one character, so its second byte is 0 only in UTF-16.
   The result is counted in UTF-16 units either way, as the caller's Substring needs. */
int GetPrivateProfileStringW(const void *app, const void *key, const void *def,
                             void *out, int size, const void *file)
{
    if (!out || size <= 0) return 0;
    int wide = file && ((const char *)file)[0] && ((const char *)file)[1] == 0;
    char *sec, *k, *d, *path;
    if (wide) {
        sec = utf8_from16(app); k = utf8_from16(key); d = utf8_from16(def); path = utf8_from16(file);
    } else {
        sec = app ? strdup(app) : NULL; k = key ? strdup(key) : NULL;
        d = def ? strdup(def) : NULL; path = file ? strdup(file) : NULL;
    }
    char *text = NULL, *found = NULL;
    if (sec && k && path) {
        for (char *c = path; *c; c++) if (*c == '\\') *c = '/';
        text = read_text(path);
    }
    if (text) {
        char *wanted_sec = trim(sec), *wanted_key = trim(k), *save = NULL;
        int in_section = 0;
        for (char *line = strtok_r(text, "\r\n", &save); line && !found; line = strtok_r(NULL, "\r\n", &save)) {
            line = trim(line);
            if (*line == ';' || *line == 0) continue;
            if (*line == '[') {
                char *end = strchr(line, ']');
                if (end) *end = 0;
                in_section = strcasecmp(trim(line + 1), wanted_sec) == 0;
            } else if (in_section) {
                char *eq = strchr(line, '=');
                if (!eq) continue;
                *eq = 0;
                if (strcasecmp(trim(line), wanted_key) == 0) {
                    char *v = trim(eq + 1);
                    size_t vl = strlen(v);
                    if (vl >= 2 && ((v[0] == '"' && v[vl - 1] == '"') || (v[0] == '\'' && v[vl - 1] == '\''))) {
                        v[vl - 1] = 0;
                        v++;
                    }
                    found = v;
                }
            }
        }
    }
    const char *value = found && *found ? found : (d ? d : "");
    int cap = (int)strlen(value) + 1;
    wchar16 *w = malloc(cap * sizeof *w);
    int units = utf16_from8(value, w, cap), n;
    if (wide) {
        n = units < size - 1 ? units : size - 1;
        memcpy(out, w, n * sizeof *w);
        ((wchar16 *)out)[n] = 0;
    } else {
        n = put_utf8(w, units, out, size);
    }
    free(w); free(text); free(sec); free(k); free(d); free(path);
    return n;
}

int IsBadWritePtr(H p, int len) { (void)p; (void)len; return 0; }

/* ---- DCs and bitmaps (gdi32 / user32) ---------------------------------------------------- */

/* A memory DC made by CreateCompatibleDC: it only remembers the object selected into it. Under
   Mono, Bitmap.GetHbitmap hands out a libgdiplus GpBitmap*, which is what gets selected. */
typedef struct DC { struct DC *next; void *selected; } DC;
static DC *dcs;
static void *bitmaps[256];          /* objects selected into our DCs, disposed by DeleteObject */

static DC *find_dc(H h)
{
    for (DC *d = dcs; d; d = d->next) if ((H)d == h) return d;
    return NULL;
}

H CreateCompatibleDC(H screen)
{
    (void)screen;
    DC *d = calloc(1, sizeof *d);
    pthread_mutex_lock(&lock);
    d->next = dcs;
    dcs = d;
    pthread_mutex_unlock(&lock);
    return (H)d;
}

H SelectObject(H hdc, H obj)
{
    H old = 0;
    pthread_mutex_lock(&lock);
    DC *d = find_dc(hdc);
    if (d) {
        old = (H)d->selected;
        d->selected = (void *)obj;
        int i, have = 0, free_slot = -1;
        for (i = 0; i < 256; i++) {
            if (bitmaps[i] == (void *)obj) have = 1;
            if (!bitmaps[i] && free_slot < 0) free_slot = i;
        }
        if (obj && !have && free_slot >= 0) bitmaps[free_slot] = (void *)obj;
    }
    pthread_mutex_unlock(&lock);
    return old;
}

int DeleteDC(H hdc)
{
    pthread_mutex_lock(&lock);
    for (DC **p = &dcs; *p; p = &(*p)->next)
        if ((H)*p == hdc) { DC *d = *p; *p = d->next; free(d); break; }
    pthread_mutex_unlock(&lock);
    return 1;
}

static void *gdiplus(const char *name)
{
    static void *lib;
    if (!lib) lib = dlopen("libgdiplus.so.0", RTLD_LAZY);
    if (!lib) lib = dlopen("libgdiplus.so", RTLD_LAZY);
    return lib ? dlsym(lib, name) : NULL;
}

int DeleteObject(H obj)
{
    int was_bitmap = 0;
    pthread_mutex_lock(&lock);
    for (int i = 0; obj && i < 256; i++)
        if (bitmaps[i] == (void *)obj) { bitmaps[i] = NULL; was_bitmap = 1; }
    pthread_mutex_unlock(&lock);
    if (was_bitmap) {
        int (*dispose)(void *) = (int (*)(void *))gdiplus("GdipDisposeImage");
        if (dispose) dispose((void *)obj);
    }
    return 1;
}

H GetDC(H hwnd) { (void)hwnd; return 0xDC0; }
int ReleaseDC(H hwnd, H hdc) { (void)hwnd; (void)hdc; return 1; }
int BitBlt(H dst, int x, int y, int w, int h, H src, int sx, int sy, H rop) { return 1; }
int PrintWindow(H hwnd, H hdc, H flags) { return 1; }
H CreateRoundRectRgn(int l, int t, int r, int b, int w, int h) { return 1; }
int SetWindowRgn(H hwnd, H rgn, int redraw) { return 1; }

/* ---- windows on the X display (Mono's windows: a control's Handle is its X client window, a
   child of its "whole" window, which for a form is a child of the root) ---------------------- */

static Display *xdpy;                /* a connection of our own to the display Mono draws on */

static Display *xdisplay(void)
{
    if (!xdpy) xdpy = XOpenDisplay(NULL);
    return xdpy;
}

/* hwnd's frame: its parent (Mono's whole window), unless that is the root. */
static Window frame_of(Display *d, Window w)
{
    Window root, parent, *kids;
    unsigned n;
    if (!XQueryTree(d, w, &root, &parent, &kids, &n)) return 0;
    if (kids) XFree(kids);
    return parent == root ? w : parent;
}

/* Our picture window in a frame: a child of it above Mono's client window, which shows the
   picture as its background and lets every mouse event through (an empty input shape) to the
   windows below, as the child windows of a layered window take the mouse on Windows while only
   the picture shows. Mono paints its own windows below it, unseen. */
static struct { Window frame, pic; } pictures[64];

static Window picture_window(Display *d, Window frame)
{
    Window root, parent, *kids;
    unsigned n, i;
    int j, slot = 0;
    if (!XQueryTree(d, frame, &root, &parent, &kids, &n)) return 0;
    for (j = 0; j < 64; j++) {
        if (pictures[j].frame != frame) continue;
        for (i = 0; i < n; i++) if (kids[i] == pictures[j].pic) break;
        if (i < n) { XFree(kids); return pictures[j].pic; }
    }
    if (kids) XFree(kids);
    for (j = 0; j < 64; j++) if (pictures[j].frame == frame || !pictures[j].frame) { slot = j; break; }
    pictures[slot].frame = frame;
    pictures[slot].pic = XCreateSimpleWindow(d, frame, 0, 0, 1, 1, 0, 0, 0);
    XShapeCombineRectangles(d, pictures[slot].pic, ShapeInput, 0, 0, NULL, 0, ShapeSet, Unsorted);
    XMapWindow(d, pictures[slot].pic);
    return pictures[slot].pic;
}

/* Mono's WinForms keeps each control's visible state and bounds itself (and creates a form's
   child windows as it shows it), where .NET learns them from the messages that ShowWindow and
   UpdateLayeredWindow send on Windows. So a handle of Mono's is told through its Control's
   property setter (Visible, Bounds), called on the calling thread; returns 0 for other windows. */
static int control_set(H hwnd, const char *setter, void *value)
{
    void *(*loaded)(const char *) = (void *(*)(const char *))dlsym(RTLD_DEFAULT, "mono_image_loaded");
    void *(*find)(void *, const char *, const char *) =
        (void *(*)(void *, const char *, const char *))dlsym(RTLD_DEFAULT, "mono_class_from_name");
    void *(*method)(void *, const char *, int) =
        (void *(*)(void *, const char *, int))dlsym(RTLD_DEFAULT, "mono_class_get_method_from_name");
    void *(*invoke)(void *, void *, void **, void **) =
        (void *(*)(void *, void *, void **, void **))dlsym(RTLD_DEFAULT, "mono_runtime_invoke");
    void *image = loaded && find && method && invoke ? loaded("System.Windows.Forms") : NULL;
    void *klass = image ? find(image, "System.Windows.Forms", "Control") : NULL;
    void *from = klass ? method(klass, "FromHandle", 1) : NULL;
    void *set = klass ? method(klass, setter, 1) : NULL;
    void *exc = NULL, *args[1] = { &hwnd };
    void *c = from && set ? invoke(from, NULL, args, &exc) : NULL;
    if (!c || exc) return 0;
    args[0] = value;
    invoke(set, c, args, &exc);
    return 1;
}

/* One 8-bit channel placed in a visual's colour mask. */
static unsigned long channel(unsigned v, unsigned long mask)
{
    int shift = 0, bits = 0;
    while (mask && !(mask & 1)) { mask >>= 1; shift++; }
    while (mask & 1) { mask >>= 1; bits++; }
    return (unsigned long)(bits >= 8 ? v << (bits - 8) : v >> (8 - bits)) << shift;
}

/* Puts w x h pixels of 32-bit ARGB (rows stride bytes apart) on the frame's picture window, over
   black where they are not opaque. */
static void show_picture(Display *d, Window frame, const uint8_t *argb, int stride, int w, int h)
{
    Window pic = picture_window(d, frame);
    XWindowAttributes wa;
    if (!pic || !XGetWindowAttributes(d, pic, &wa) || wa.visual->class != TrueColor) return;
    XImage *img = XCreateImage(d, wa.visual, wa.depth, ZPixmap, 0, NULL, w, h, 32, 0);
    img->data = malloc((size_t)img->bytes_per_line * h);
    for (int y = 0; y < h; y++)
        for (int i = 0; i < w; i++) {
            uint32_t p = ((const uint32_t *)(argb + (size_t)y * stride))[i], a = p >> 24;
            XPutPixel(img, i, y, channel(((p >> 16) & 255) * a / 255, wa.visual->red_mask)
                               | channel(((p >> 8) & 255) * a / 255, wa.visual->green_mask)
                               | channel((p & 255) * a / 255, wa.visual->blue_mask));
        }
    Pixmap pixmap = XCreatePixmap(d, pic, w, h, wa.depth);
    GC gc = XCreateGC(d, pixmap, 0, NULL);
    XPutImage(d, pixmap, gc, img, 0, 0, 0, 0, w, h);
    XFreeGC(d, gc);
    XDestroyImage(img);
    XSetWindowBackgroundPixmap(d, pic, pixmap);
    XFreePixmap(d, pixmap);
    XMoveResizeWindow(d, pic, 0, 0, w, h);
    XRaiseWindow(d, pic);
    XClearWindow(d, pic);
}

/* Moves hwnd (a form of Mono's through its Control.Bounds) to pptDst at psize and puts the bitmap
   selected into hdcSrc (from pptSrc) on it; also writes that bitmap to <dir>/alert-<hwnd>.png and
   tells its place on stderr. */
int UpdateLayeredWindow(H hwnd, H hdcDst, void *pptDst, void *psize, H hdcSrc, void *pptSrc,
                        int crKey, void *pblend, int flags)
{
    static const struct { uint32_t d1; uint16_t d2, d3; uint8_t d4[8]; } png =
        { 0x557CF406, 0x1A04, 0x11D3, { 0x9A, 0x73, 0x00, 0x00, 0xF8, 0x1E, 0xF3, 0x2E } };
    int (*save)(void *, const wchar16 *, const void *, const void *) =
        (int (*)(void *, const wchar16 *, const void *, const void *))gdiplus("GdipSaveImageToFile");
    int (*lockbits)(void *, const int32_t *, unsigned, int, void *) =
        (int (*)(void *, const int32_t *, unsigned, int, void *))gdiplus("GdipBitmapLockBits");
    int (*unlockbits)(void *, void *) = (int (*)(void *, void *))gdiplus("GdipBitmapUnlockBits");
    int (*width)(void *, uint32_t *) = (int (*)(void *, uint32_t *))gdiplus("GdipGetImageWidth");
    int (*height)(void *, uint32_t *) = (int (*)(void *, uint32_t *))gdiplus("GdipGetImageHeight");
    pthread_mutex_lock(&lock);
    DC *d = find_dc(hdcSrc);
    void *image = d ? d->selected : NULL;
    pthread_mutex_unlock(&lock);
    if (!image || !save) return 0;

    const char *dir = getenv("MD_ALERT_PNG_DIR");
    if (!dir || !*dir) dir = getenv("TMPDIR");
    if (!dir || !*dir) dir = "/tmp";
    char path[4096];
    wchar16 wpath[4096];
    snprintf(path, sizeof path, "%s/alert-%ld.png", dir, (long)hwnd);
    utf16_from8(path, wpath, 4096);
    if (pptDst) fprintf(stderr, "%s at %d,%d\n", path, ((int *)pptDst)[0], ((int *)pptDst)[1]);
    int saved = save(image, wpath, &png, NULL) == 0;

    /* The part of the picture to show: psize from pptSrc, within the bitmap. */
    uint32_t iw = 0, ih = 0;
    if (!lockbits || !unlockbits || !width || !height || width(image, &iw) || height(image, &ih)) return saved;
    int32_t r[4] = { pptSrc ? ((int *)pptSrc)[0] : 0, pptSrc ? ((int *)pptSrc)[1] : 0, 0, 0 };
    r[2] = psize ? ((int *)psize)[0] : (int)iw - r[0];
    r[3] = psize ? ((int *)psize)[1] : (int)ih - r[1];
    if (r[0] < 0 || r[1] < 0 || r[2] <= 0 || r[3] <= 0 || r[0] + r[2] > (int)iw || r[1] + r[3] > (int)ih)
        return saved;
    struct { uint32_t w, h; int32_t stride; int32_t format; uint8_t *scan0; uintptr_t reserved[8]; } bits;
    if (lockbits(image, r, 1 /* read */, 0x26200A /* 32bppARGB */, &bits)) return saved;
    int32_t bounds[4] = { pptDst ? ((int *)pptDst)[0] : 0, pptDst ? ((int *)pptDst)[1] : 0, r[2], r[3] };
    int mono = pptDst && control_set(hwnd, "set_Bounds", bounds);
    pthread_mutex_lock(&lock);
    Display *x = xdisplay();
    Window frame = x ? frame_of(x, hwnd) : 0;
    if (frame) {
        if (!mono && pptDst) XMoveResizeWindow(x, frame, bounds[0], bounds[1], r[2], r[3]);
        else if (!mono) XResizeWindow(x, frame, r[2], r[3]);
        show_picture(x, frame, bits.scan0, bits.stride, r[2], r[3]);
        XSync(x, False);
    }
    pthread_mutex_unlock(&lock);
    unlockbits(image, &bits);
    return saved;
}

/* Shows hwnd (with its frame), or with 0 (SW_HIDE) hides it; returns whether it was visible
   before. Mono shows a form without activating it when its ShowWithoutActivation says so, as
   the Alert's does for SW_SHOWNA; other windows are only mapped, never activated. */
int ShowWindow(H hwnd, int cmd)
{
    XWindowAttributes wa;
    int was = 0, visible = cmd != 0;
    pthread_mutex_lock(&lock);
    Display *x = xdisplay();
    Window frame = x && hwnd ? frame_of(x, hwnd) : 0;
    if (frame && XGetWindowAttributes(x, hwnd, &wa)) was = wa.map_state == IsViewable;
    pthread_mutex_unlock(&lock);
    if (control_set(hwnd, "set_Visible", &visible) || !frame) return was;
    pthread_mutex_lock(&lock);
    if (!visible) XUnmapWindow(x, frame);
    else { XMapWindow(x, hwnd); XMapWindow(x, frame); }
    XSync(x, False);
    pthread_mutex_unlock(&lock);
    return was;
}

/* ---- user32 windows ---------------------------------------------------------------------- */

int SetWindowPos(H hwnd, H after, int x, int y, int cx, int cy, unsigned flags) { return 1; }
void keybd_event(int vk, int scan, int flags, H extra) { }
int SetForegroundWindow(H hwnd) { return 1; }
H GetForegroundWindow(void) { return 0; }
int FlashWindow(H hwnd, int invert) { return 0; }
H GetParent(H hwnd) { return 0; }
H IsWindow(H hwnd) { return hwnd != 0; }
H IsWindowVisible(H hwnd) { return hwnd != 0; }
int EnumWindows(void *callback, H lparam) { return 1; }   /* no other windows to report */
H SendMessageA(H hwnd, int msg, H wparam, H lparam) { return 0; }
int PostMessageA(H hwnd, int msg, H wparam, H lparam) { return 1; }

int SetWindowText(H hwnd, const void *text) { return 1; }
int SetWindowTextA(H hwnd, const void *text) { return 1; }
int SetWindowTextW(H hwnd, const void *text) { return 1; }
H FindWindow(const void *cls, const void *name) { return 0; }
H FindWindowA(const void *cls, const void *name) { return 0; }
H FindWindowW(const void *cls, const void *name) { return 0; }

/* No window has a title or class name here: the buffer gets an empty string. */
static int empty_text(void *buf, int cch)
{
    if (buf && cch > 0) memset(buf, 0, cch >= 2 ? 2 : 1);
    return 0;
}
int GetWindowText(H hwnd, void *buf, int cch) { return empty_text(buf, cch); }
int GetWindowTextA(H hwnd, void *buf, int cch) { return empty_text(buf, cch); }
int GetWindowTextW(H hwnd, void *buf, int cch) { return empty_text(buf, cch); }
int GetClassName(H hwnd, void *buf, int cch) { return empty_text(buf, cch); }
int GetClassNameA(H hwnd, void *buf, int cch) { return empty_text(buf, cch); }
int GetClassNameW(H hwnd, void *buf, int cch) { return empty_text(buf, cch); }

int GetWindowRect(H hwnd, RECT32 *r)
{
    if (!r) return 0;
    r->left = 100; r->top = 100; r->right = 400; r->bottom = 700;
    return 1;
}

int GetClientRect(H hwnd, RECT32 *r)
{
    if (!r) return 0;
    r->left = 0; r->top = 0; r->right = 640; r->bottom = 480;
    return 1;
}

/* Window properties, kept per window and (ANSI) name. */
static struct { H hwnd; char name[64]; H data; } props[256];

int SetPropA(H hwnd, const char *name, H data)
{
    int slot = -1;
    if (!name) return 0;
    pthread_mutex_lock(&lock);
    for (int i = 0; i < 256; i++) {
        if (props[i].name[0] && props[i].hwnd == hwnd && strcmp(props[i].name, name) == 0) { slot = i; break; }
        if (!props[i].name[0] && slot < 0) slot = i;
    }
    if (slot >= 0) {
        props[slot].hwnd = hwnd;
        snprintf(props[slot].name, sizeof props[slot].name, "%s", name);
        props[slot].data = data;
    }
    pthread_mutex_unlock(&lock);
    return slot >= 0;
}

H GetPropA(H hwnd, const char *name)
{
    H data = 0;
    if (!name) return 0;
    pthread_mutex_lock(&lock);
    for (int i = 0; i < 256; i++)
        if (props[i].name[0] && props[i].hwnd == hwnd && strcmp(props[i].name, name) == 0) { data = props[i].data; break; }
    pthread_mutex_unlock(&lock);
    return data;
}

/* ---- winmm, dwmapi, uxtheme -------------------------------------------------------------- */

int PlaySound(const void *sound, H module, int flags) { return 1; }
int PlaySoundA(const void *sound, H module, int flags) { return 1; }
int PlaySoundW(const void *sound, H module, int flags) { return 1; }
int DwmIsCompositionEnabled(int32_t *enabled) { if (enabled) *enabled = 0; return 0; }
int IsCompositionActive(void) { return 0; }

/* ---- advapi32: no registry here; keys open, values are never found --------------------- */

int RegCloseKey(H key) { return 0; }
int RegOpenKeyA(H root, const char *sub, int32_t *result) { if (result) *result = 0x100; return 0; }
int RegOpenKeyExA(H root, const char *sub, int opts, int sam, int32_t *result) { if (result) *result = 0x100; return 0; }
int RegCreateKeyA(H root, const char *sub, int32_t *result) { if (result) *result = 0x100; return 0; }
int RegDeleteKeyA(H key, const char *sub) { return 0; }
int RegSetValueA(H key, const char *sub, int type, const char *data, int len) { return 0; }
int RegSetValueExA(H key, const char *name, int reserved, int type, const void *data, int len) { return 0; }
int RegQueryValueExA(H key, const char *name, int reserved, int32_t *type, void *data, int32_t *len) { return 2; }
