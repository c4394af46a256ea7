/* Stand-in for Windows' user32.dll and gdi32.dll (Windows itself is not here): only the functions
   that the two programs' Declare statements reach. Menus are kept in memory; a window capture is
   read from the X server with Xlib, since under Mono on X11 a form's Handle is its X window. Also
   answers libgdiplus' GdipCreateBitmapFromHBITMAP for its own bitmap handles (Mono routes that one
   entry point here through the Mono config that the build writes) and hands other handles on. */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <dlfcn.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

#define MF_CHECKED 0x8
#define MF_POPUP 0x10
#define MF_BYPOSITION 0x400
#define PIXELFORMAT32BPPRGB 0x00022009
#define MAXOBJ 4096
#define BASE 0x100 /* handles are small numbers of the stand-in's own, never pointers */

enum { FREE, MENU, WINDC, MEMDC, BITMAP };
typedef struct { int flags, id, popup; char *text; } Item;
typedef struct {
    int kind;
    long window;          /* MENU: the window whose system menu it is; WINDC: the window */
    Item *items;          /* MENU */
    int count;
    int selected;         /* MEMDC: the bitmap selected into it */
    int width, height;    /* BITMAP */
    uint32_t *pixels;
} Obj;

static Obj objs[MAXOBJ];
static Display *dpy;

static int new_obj(int kind) {
    for (int i = 0; i < MAXOBJ; i++)
        if (objs[i].kind == FREE) {
            memset(&objs[i], 0, sizeof(Obj));
            objs[i].kind = kind;
            return i + BASE;
        }
    return 0;
}

static Obj *get(long h, int kind) {
    long i = h - BASE;
    return (i >= 0 && i < MAXOBJ && objs[i].kind == kind) ? &objs[i] : NULL;
}

/* ---- menus ---- */

int GetSystemMenu(int hwnd, int revert) {
    for (int i = 0; i < MAXOBJ; i++)
        if (objs[i].kind == MENU && objs[i].window == hwnd) {
            if (!revert) return i + BASE;
            objs[i].count = 0;
            return 0;
        }
    if (revert) return 0;
    int h = new_obj(MENU);
    if (h) get(h, MENU)->window = hwnd;
    return h;
}

int CreatePopupMenu(void) { return new_obj(MENU); }

int AppendMenuA(int menu, int flags, int id, const char *text) {
    Obj *m = get(menu, MENU);
    if (!m) return 0;
    Item *items = realloc(m->items, (m->count + 1) * sizeof(Item));
    if (!items) return 0;
    m->items = items;
    Item *it = &items[m->count++];
    it->flags = flags;
    it->popup = (flags & MF_POPUP) ? id : 0;
    it->id = (flags & MF_POPUP) ? -1 : id;
    it->text = strdup(text ? text : "");
    return 1;
}

/* An item by position, or by command in the menu and its popups, as Windows looks it up. */
static Item *find(int menu, int key, int flags) {
    Obj *m = get(menu, MENU);
    if (!m) return NULL;
    if (flags & MF_BYPOSITION) return key >= 0 && key < m->count ? &m->items[key] : NULL;
    for (int i = 0; i < m->count; i++) {
        Item *it = &m->items[i];
        if (it->popup) {
            Item *sub = find(it->popup, key, flags);
            if (sub) return sub;
        } else if (it->id == key) return it;
    }
    return NULL;
}

int CheckMenuItem(int menu, int id, int check) {
    Item *it = find(menu, id, check);
    if (!it) return -1;
    int previous = it->flags & MF_CHECKED;
    it->flags = (it->flags & ~MF_CHECKED) | (check & MF_CHECKED);
    return previous;
}

int GetMenuItemCount(int menu) {
    Obj *m = get(menu, MENU);
    return m ? m->count : -1;
}

int GetSubMenu(int menu, int pos) {
    Item *it = find(menu, pos, MF_BYPOSITION);
    return it ? it->popup : 0;
}

int GetMenuItemID(int menu, int pos) {
    Item *it = find(menu, pos, MF_BYPOSITION);
    return it ? it->id : -1;
}

int GetMenuState(int menu, int key, int flags) {
    Item *it = find(menu, key, flags);
    return it ? (it->flags & ~MF_POPUP) : -1;
}

int GetMenuStringA(int menu, int key, char *text, int max, int flags) {
    Item *it = find(menu, key, flags);
    if (!it || max <= 0) return 0;
    strncpy(text, it->text, max - 1);
    text[max - 1] = 0;
    return (int)strlen(text);
}

/* ---- window capture ---- */

static int quiet(Display *d, XErrorEvent *e) { (void)d; (void)e; return 0; }

/* Reads a window's attributes without letting an X error reach the program's own handler. */
static int attributes(long window, XWindowAttributes *a) {
    if (!dpy && !(dpy = XOpenDisplay(NULL))) return 0;
    XSync(dpy, False);
    int (*old)(Display *, XErrorEvent *) = XSetErrorHandler(quiet);
    int ok = window && XGetWindowAttributes(dpy, (Window)window, a);
    XSync(dpy, False);
    XSetErrorHandler(old);
    return ok;
}

int IsWindow(int hwnd) {
    XWindowAttributes a;
    return attributes(hwnd, &a) ? 1 : 0;
}

int GetWindowDC(int hwnd) {
    XWindowAttributes a;
    if (!attributes(hwnd, &a)) return 0;
    int h = new_obj(WINDC);
    if (h) get(h, WINDC)->window = hwnd;
    return h;
}

int ReleaseDC(int hwnd, int hdc) {
    Obj *dc = get(hdc, WINDC);
    if (!dc || dc->window != hwnd) return 0;
    dc->kind = FREE;
    return 1;
}

typedef struct { int32_t left, top, right, bottom; } RECT;

int GetWindowRect(int hwnd, RECT *r) {
    XWindowAttributes a;
    Window child;
    int x, y;
    if (!attributes(hwnd, &a)) return 0;
    XTranslateCoordinates(dpy, (Window)hwnd, a.root, 0, 0, &x, &y, &child);
    r->left = x;
    r->top = y;
    r->right = x + a.width;
    r->bottom = y + a.height;
    return 1;
}

int CreateCompatibleDC(int hdc) {
    (void)hdc;
    return new_obj(MEMDC);
}

int DeleteDC(int hdc) {
    Obj *dc = get(hdc, MEMDC);
    if (!dc) return 0;
    dc->kind = FREE;
    return 1;
}

int CreateCompatibleBitmap(int hdc, int width, int height) {
    if (width <= 0 || height <= 0) return 0;
    (void)hdc;
    uint32_t *pixels = calloc((size_t)width * height, 4);
    if (!pixels) return 0;
    int h = new_obj(BITMAP);
    if (!h) { free(pixels); return 0; }
    Obj *b = get(h, BITMAP);
    b->width = width;
    b->height = height;
    b->pixels = pixels;
    return h;
}

int SelectObject(int hdc, int object) {
    Obj *dc = get(hdc, MEMDC);
    if (!dc) return 0;
    int previous = dc->selected;
    dc->selected = object;
    return previous;
}

int DeleteObject(int object) {
    Obj *b = get(object, BITMAP);
    if (!b) return 0;
    free(b->pixels);
    b->kind = FREE;
    return 1;
}

/* Copies the source window's pixels into the bitmap selected into the destination DC. */
int BitBlt(int dest, int x, int y, int width, int height, int src, int sx, int sy, int rop) {
    (void)rop;
    Obj *dc = get(dest, MEMDC), *from = get(src, WINDC);
    Obj *b = dc ? get(dc->selected, BITMAP) : NULL;
    XWindowAttributes a;
    if (!b || !from || !attributes(from->window, &a) || a.map_state != IsViewable) return 0;
    if (sx + width > a.width) width = a.width - sx;
    if (sy + height > a.height) height = a.height - sy;
    if (x + width > b->width) width = b->width - x;
    if (y + height > b->height) height = b->height - y;
    if (width <= 0 || height <= 0 || sx < 0 || sy < 0 || x < 0 || y < 0) return 0;
    int (*old)(Display *, XErrorEvent *) = XSetErrorHandler(quiet);
    XImage *img = XGetImage(dpy, (Window)from->window, sx, sy, width, height, AllPlanes, ZPixmap);
    XSync(dpy, False);
    XSetErrorHandler(old);
    if (!img) return 0;
    for (int row = 0; row < height; row++)
        for (int col = 0; col < width; col++) {
            unsigned long p = XGetPixel(img, col, row);
            uint32_t r = (p & img->red_mask) * 255 / img->red_mask;
            uint32_t g = (p & img->green_mask) * 255 / img->green_mask;
            uint32_t bl = (p & img->blue_mask) * 255 / img->blue_mask;
            b->pixels[(size_t)(y + row) * b->width + x + col] = 0xFF000000u | r << 16 | g << 8 | bl;
        }
    XDestroyImage(img);
    return 1;
}

/* ---- libgdiplus ---- */

static void *gdiplus(const char *name) {
    static void *lib;
    if (!lib) lib = dlopen("libgdiplus.so.0", RTLD_LAZY);
    return lib ? dlsym(lib, name) : NULL;
}

int GdipCreateBitmapFromHBITMAP(void *hbm, void *palette, void **image) {
    Obj *b = get((long)(intptr_t)hbm, BITMAP);
    if (!b) {
        int (*next)(void *, void *, void **) = gdiplus("GdipCreateBitmapFromHBITMAP");
        return next ? next(hbm, palette, image) : 1;
    }
    int (*scan0)(int, int, int, int, void *, void **) = gdiplus("GdipCreateBitmapFromScan0");
    int (*clone)(void *, void **) = gdiplus("GdipCloneImage");
    int (*dispose)(void *) = gdiplus("GdipDisposeImage");
    void *view;
    if (!scan0 || !clone || !dispose) return 1;
    int status = scan0(b->width, b->height, b->width * 4, PIXELFORMAT32BPPRGB, b->pixels, &view);
    if (status) return status;
    status = clone(view, image);
    dispose(view);
    return status;
}
