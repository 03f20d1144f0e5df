/* Stand-in for the Pocket PC's coredll.dll (the device this machine lacks), built as
 * libcoredll.so and reached through the dllmap in each program's .config.
 * Registry: kept in a text file (COREDLL_REGISTRY, default ~/.smarttools-registry), one line a
 * value: key path, TAB, value name, TAB, type, TAB, data. Windows: the X11 display's top-level
 * windows. GDI and the shell icon: plain memory bitmaps, so icons come out blank. Reset, power
 * key and process start: one line each on stderr. Strings arrive as UTF-8 (VB's Declare is Ansi). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>
#include <unistd.h>
#include <signal.h>
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <X11/extensions/XRes.h>

/* ---------- registry ---------- */
#define MAXVALS 512
#define MAXKEYS 64
typedef struct { char key[256]; char name[128]; int type; char data[512]; } RegVal;
static RegVal vals[MAXVALS];
static int nvals;
static char keys[MAXKEYS][256];   /* open handles: index + 1 */

static const char *regfile(void) {
    static char path[512];
    const char *p = getenv("COREDLL_REGISTRY");
    if (p && *p) return p;
    snprintf(path, sizeof path, "%s/.smarttools-registry", getenv("HOME") ? getenv("HOME") : "/tmp");
    return path;
}

static void regload(void) {
    char line[1024];
    FILE *f = fopen(regfile(), "r");
    nvals = 0;
    if (!f) return;
    while (nvals < MAXVALS && fgets(line, sizeof line, f)) {
        char *k = strtok(line, "\t\r\n"), *n = strtok(NULL, "\t\r\n"), *t = strtok(NULL, "\t\r\n"), *d = strtok(NULL, "\r\n");
        if (!k) continue;
        RegVal *v = &vals[nvals++];
        snprintf(v->key, sizeof v->key, "%s", k);
        snprintf(v->name, sizeof v->name, "%s", n ? n : "");
        v->type = t ? atoi(t) : 0;
        snprintf(v->data, sizeof v->data, "%s", d ? d : "");
    }
    fclose(f);
}

static void regsave(void) {
    FILE *f = fopen(regfile(), "w");
    if (!f) return;
    for (int i = 0; i < nvals; i++) {
        if (vals[i].name[0]) fprintf(f, "%s\t%s\t%d\t%s\n", vals[i].key, vals[i].name, vals[i].type, vals[i].data);
        else fprintf(f, "%s\n", vals[i].key);   /* a key with no values */
    }
    fclose(f);
}

static void keypath(char *out, size_t n, int32_t root, const char *sub) {
    const char *r = root == (int32_t)0x80000002 ? "HKLM" : root == (int32_t)0x80000001 ? "HKCU" : NULL;
    if (!r && root > 0 && root <= MAXKEYS) r = keys[root - 1];
    snprintf(out, n, "%s%s%s", r ? r : "?", sub && *sub ? "\\" : "", sub ? sub : "");
}

static RegVal *find(const char *key, const char *name) {
    for (int i = 0; i < nvals; i++)
        if (!strcasecmp(vals[i].key, key) && !strcasecmp(vals[i].name, name)) return &vals[i];
    return NULL;
}

static int keyexists(const char *key) {
    size_t n = strlen(key);
    for (int i = 0; i < nvals; i++)
        if (!strncasecmp(vals[i].key, key, n) && (vals[i].key[n] == 0 || vals[i].key[n] == '\\')) return 1;
    return 0;
}

static int openhandle(const char *path) {
    for (int i = 0; i < MAXKEYS; i++)
        if (!keys[i][0]) { snprintf(keys[i], sizeof keys[i], "%s", path); return i + 1; }
    return 0;
}

int32_t RegCreateKeyExW(int32_t hkey, const char *sub, int32_t res, int32_t cls, int32_t opt, int32_t sam, int32_t sa, int32_t *result, int32_t disp) {
    char path[256];
    keypath(path, sizeof path, hkey, sub);
    regload();
    if (!keyexists(path) && nvals < MAXVALS) {
        snprintf(vals[nvals].key, sizeof vals[nvals].key, "%s", path);
        vals[nvals].name[0] = 0;
        nvals++;
        regsave();
    }
    *result = openhandle(path);
    return *result ? 0 : 1;
}

int32_t RegOpenKeyExW(int32_t hkey, const char *sub, int32_t opt, int32_t sam, int32_t *result) {
    char path[256];
    keypath(path, sizeof path, hkey, sub);
    regload();
    if (!keyexists(path)) return 2; /* ERROR_FILE_NOT_FOUND */
    *result = openhandle(path);
    return *result ? 0 : 1;
}

int32_t RegCloseKey(int32_t hkey) {
    if (hkey > 0 && hkey <= MAXKEYS) keys[hkey - 1][0] = 0;
    return 0;
}

int32_t RegDeleteKeyW(int32_t hkey, const char *sub) {
    char path[256];
    int j = 0;
    keypath(path, sizeof path, hkey, sub);
    regload();
    for (int i = 0; i < nvals; i++)
        if (strcasecmp(vals[i].key, path)) vals[j++] = vals[i];
    nvals = j;
    regsave();
    return 0;
}

/* lpData is a buffer (string), or a plain number that the caller passes for "no buffer". */
int32_t RegQueryValueExW(int32_t hkey, const char *name, int32_t res, int32_t *type, intptr_t data, int32_t *len) {
    if (hkey <= 0 || hkey > MAXKEYS || !keys[hkey - 1][0]) return 6; /* ERROR_INVALID_HANDLE */
    regload();
    RegVal *v = find(keys[hkey - 1], name ? name : "");
    if (!v) return 2;
    if ((intptr_t)type > 4096) *type = v->type;
    int32_t need = v->type == 4 ? 4 : (int32_t)strlen(v->data) + 1; /* REG_DWORD: the number */
    if (data > 4096 && (intptr_t)len > 4096) {
        if (*len < need) return 234; /* ERROR_MORE_DATA */
        if (v->type == 4) *(int32_t *)data = atoi(v->data);
        else memcpy((char *)data, v->data, need);
    }
    if ((intptr_t)len > 4096) *len = need;
    return 0;
}

int32_t RegSetValueExW(int32_t hkey, const char *name, int32_t res, int32_t type, const char *data, int32_t len) {
    if (hkey <= 0 || hkey > MAXKEYS || !keys[hkey - 1][0]) return 6;
    regload();
    RegVal *v = find(keys[hkey - 1], name ? name : "");
    if (!v) {
        if (nvals >= MAXVALS) return 14;
        v = &vals[nvals++];
        snprintf(v->key, sizeof v->key, "%s", keys[hkey - 1]);
        snprintf(v->name, sizeof v->name, "%s", name ? name : "");
    }
    v->type = type;
    if (type == 4) snprintf(v->data, sizeof v->data, "%d", *(const int32_t *)data);
    else snprintf(v->data, sizeof v->data, "%s", data);
    regsave();
    return 0;
}

/* ---------- device commands: one line each on stderr ---------- */
int32_t KernelIoControl(int32_t code, void *in, int32_t inSize, void *out, int32_t outSize, int32_t ret) {
    fprintf(stderr, "coredll: KernelIoControl 0x%08X\n", (unsigned)code);
    fflush(stderr);
    return 1;
}

void keybd_event(uint8_t vk, uint8_t scan, int32_t flags, int32_t extra) {
    fprintf(stderr, "coredll: keybd_event %u %d\n", vk, flags);
    fflush(stderr);
}

int32_t CreateProcess(const char *image, const char *cmd, void *pa, void *ta, int32_t inherit, int32_t flags, void *env, void *dir, void *si, int32_t *pi) {
    fprintf(stderr, "coredll: CreateProcess %s %s\n", image ? image : "", cmd ? cmd : "");
    fflush(stderr);
    return 1;
}

/* ---------- windows: X11 top-level windows ---------- */
static Display *dpy;
static int ignore(Display *d, XErrorEvent *e) { return 0; } /* a window that went away: the call just fails */
static Display *display(void) {
    if (!dpy) { XInitThreads(); XSetErrorHandler(ignore); dpy = XOpenDisplay(NULL); }
    return dpy;
}

/* A window manager's frame holds the program's own window: the one with WM_STATE. */
static Window client(Window w, int depth) {
    Atom type = None;
    int fmt;
    unsigned long n, after;
    unsigned char *p = NULL;
    Window root, parent, *kids = NULL, found = 0;
    unsigned int nk = 0;
    if (XGetWindowProperty(dpy, w, XInternAtom(dpy, "WM_STATE", False), 0, 0, False, AnyPropertyType, &type, &fmt, &n, &after, &p) == Success && p) XFree(p);
    if (type != None || depth == 0) return type != None ? w : 0;
    if (XQueryTree(dpy, w, &root, &parent, &kids, &nk))
        for (unsigned int i = 0; i < nk && !found; i++) found = client(kids[i], depth - 1);
    if (kids) XFree(kids);
    return found;
}

static int toplevels(Window **list) {
    Window root, parent;
    unsigned int n = 0;
    *list = NULL;
    if (!display() || !XQueryTree(dpy, DefaultRootWindow(dpy), &root, &parent, list, &n)) return 0;
    for (unsigned int i = 0; i < n; i++) {
        Window c = client((*list)[i], 2);
        if (c) (*list)[i] = c;
    }
    /* X lists bottom first; Windows' order is top first. */
    for (unsigned int i = 0; i < n / 2; i++) { Window t = (*list)[i]; (*list)[i] = (*list)[n - 1 - i]; (*list)[n - 1 - i] = t; }
    return (int)n;
}

intptr_t GetDesktopWindow(void) { return display() ? (intptr_t)DefaultRootWindow(dpy) : 0; }

intptr_t GetWindow(intptr_t hwnd, int32_t cmd) {
    Window *w;
    intptr_t r = 0;
    int n = toplevels(&w), i;
    if (n == 0) return 0;
    for (i = 0; i < n && (intptr_t)w[i] != hwnd; i++);
    switch (cmd) {
    case 0: r = w[0]; break;                              /* GW_HWNDFIRST */
    case 1: r = w[n - 1]; break;                          /* GW_HWNDLAST */
    case 2: r = i < n - 1 ? w[i + 1] : i == n ? w[n - 1] : 0; break; /* GW_HWNDNEXT; a gone window ends the walk */
    case 3: r = i > 0 && i < n ? w[i - 1] : 0; break;     /* GW_HWNDPREV */
    case 4: {                                             /* GW_OWNER: WM_TRANSIENT_FOR */
        Window owner = 0;
        if (i < n && XGetTransientForHint(dpy, (Window)hwnd, &owner)) r = owner;
        break; }
    }
    XFree(w);
    return r;
}

int32_t IsWindowVisible(intptr_t hwnd) {
    XWindowAttributes a;
    if (!display() || !hwnd || !XGetWindowAttributes(dpy, (Window)hwnd, &a)) return 0;
    return a.map_state == IsViewable;
}

int32_t GetWindowText(intptr_t hwnd, char *buf, int32_t max) {
    Atom utf8 = XInternAtom(display(), "UTF8_STRING", False), type;
    int fmt;
    unsigned long n, after;
    unsigned char *p = NULL;
    if (max <= 0) return 0;
    buf[0] = 0;
    if (XGetWindowProperty(dpy, (Window)hwnd, XInternAtom(dpy, "_NET_WM_NAME", False), 0, 1024, False, utf8, &type, &fmt, &n, &after, &p) == Success && p && n) {
        snprintf(buf, max, "%s", (char *)p);
    } else {
        char *name = NULL;
        if (XFetchName(dpy, (Window)hwnd, &name) && name) { snprintf(buf, max, "%s", name); XFree(name); }
    }
    if (p) XFree(p);
    return (int32_t)strlen(buf);
}

intptr_t GetWindowThreadProcessId(intptr_t hwnd, int32_t *pid) {
    XResClientIdSpec spec = { (XID)hwnd, XRES_CLIENT_ID_PID_MASK };
    XResClientIdValue *ids = NULL;
    long n = 0;
    *pid = 0;
    if (display() && XResQueryClientIds(dpy, 1, &spec, &n, &ids) == Success) {
        for (long i = 0; i < n; i++) {
            pid_t p = XResGetClientPid(&ids[i]);
            if (p > 0) *pid = p;
        }
        XResClientIdsDestroy(n, ids);
    }
    return *pid;
}

/* The handle is a process id: its program, or for a mono program the path of its .exe. */
int32_t GetModuleFileName(intptr_t module, char *buf, int32_t max) {
    char path[64], cmd[4096];
    ssize_t n;
    if (max <= 0) return 0;
    buf[0] = 0;
    snprintf(path, sizeof path, "/proc/%ld/cmdline", (long)module);
    FILE *f = fopen(path, "r");
    if (f) {
        n = (ssize_t)fread(cmd, 1, sizeof cmd - 1, f);
        fclose(f);
        cmd[n > 0 ? n : 0] = 0;
        for (char *a = cmd; a < cmd + n; a += strlen(a) + 1) {
            size_t l = strlen(a);
            if (l > 4 && !strcasecmp(a + l - 4, ".exe")) { snprintf(buf, max, "%s", a); return (int32_t)strlen(buf); }
        }
    }
    snprintf(path, sizeof path, "/proc/%ld/exe", (long)module);
    n = readlink(path, cmd, sizeof cmd - 1);
    if (n > 0) { cmd[n] = 0; snprintf(buf, max, "%s", cmd); }
    return (int32_t)strlen(buf);
}

intptr_t SendMessage(intptr_t hwnd, int32_t msg, int32_t wparam, int32_t lparam) {
    if (msg != 0x10 || !display()) return 0; /* only WM_CLOSE: ask the window to close */
    XEvent e = { 0 };
    e.xclient.type = ClientMessage;
    e.xclient.window = (Window)hwnd;
    e.xclient.message_type = XInternAtom(dpy, "WM_PROTOCOLS", False);
    e.xclient.format = 32;
    e.xclient.data.l[0] = XInternAtom(dpy, "WM_DELETE_WINDOW", False);
    e.xclient.data.l[1] = CurrentTime;
    XSendEvent(dpy, (Window)hwnd, False, NoEventMask, &e);
    XFlush(dpy);
    return 0;
}

int32_t SetForegroundWindow(intptr_t hwnd) {
    XEvent e = { 0 };
    if (!display() || !hwnd) return 0;
    /* Ask a window manager to activate it (_NET_ACTIVE_WINDOW); without one, raise and focus it. */
    e.xclient.type = ClientMessage;
    e.xclient.window = (Window)hwnd;
    e.xclient.message_type = XInternAtom(dpy, "_NET_ACTIVE_WINDOW", False);
    e.xclient.format = 32;
    e.xclient.data.l[0] = 2;
    XSendEvent(dpy, DefaultRootWindow(dpy), False, SubstructureRedirectMask | SubstructureNotifyMask, &e);
    XRaiseWindow(dpy, (Window)hwnd);
    XSetInputFocus(dpy, (Window)hwnd, RevertToParent, CurrentTime);
    XFlush(dpy);
    return 1;
}

/* As on the device, only a window of the calling program: the one with the X focus, else its
   topmost visible top-level window (the one that Show has just shown). */
intptr_t GetFocus(void) {
    Window w = 0, *list;
    int revert, n, i;
    int32_t pid;
    if (!display()) return 0;
    XGetInputFocus(dpy, &w, &revert);
    if (w > 1 && GetWindowThreadProcessId(w, &pid) == getpid()) return (intptr_t)w;
    n = toplevels(&list);
    for (w = 0, i = 0; i < n && !w; i++)
        if (IsWindowVisible(list[i]) && GetWindowThreadProcessId(list[i], &pid) == getpid()) w = list[i];
    if (list) XFree(list);
    return (intptr_t)w;
}

int32_t SetWindowPos(intptr_t hwnd, intptr_t after, int32_t x, int32_t y, int32_t cx, int32_t cy, int32_t flags) {
    if (!display() || !hwnd) return 0;
    if (!(flags & 0x2)) XMoveWindow(dpy, (Window)hwnd, x, y);           /* SWP_NOMOVE */
    if (!(flags & 0x1) && cx > 0 && cy > 0) XResizeWindow(dpy, (Window)hwnd, cx, cy); /* SWP_NOSIZE */
    XFlush(dpy);
    return 1;
}

int32_t SetWindowLong(intptr_t hwnd, int32_t index, int32_t value) { return 0; } /* X11 has no window styles */
int32_t GetWindowLong(intptr_t hwnd, int32_t index) { return 0; }
int32_t EnumWindows(void *fn, int32_t lparam) { return 0; }

/* ---------- GDI and shell icon: plain memory, blank icons ---------- */
typedef struct { uint32_t size; int32_t w, h; uint32_t planesbits; } BmpHead;

intptr_t GetDC(intptr_t hwnd) { return 1; }
int32_t ReleaseDC(intptr_t hwnd, intptr_t hdc) { return 1; }
intptr_t CreateCompatibleDC(intptr_t hdc) { return (intptr_t)calloc(1, sizeof(intptr_t)); }
int32_t DeleteDC(intptr_t hdc) { free((void *)hdc); return 1; }
intptr_t SelectObject(intptr_t hdc, intptr_t obj) {
    intptr_t old = *(intptr_t *)hdc;
    *(intptr_t *)hdc = obj;
    return old;
}
intptr_t CreateDIBSection(intptr_t hdc, const BmpHead *bi, uint32_t usage, void **bits, intptr_t section, uint32_t offset) {
    int bpp = bi->planesbits >> 16, h = bi->h < 0 ? -bi->h : bi->h;
    size_t stride = (((size_t)bi->w * bpp + 31) & ~31u) >> 3;
    *bits = calloc(stride * h + 1, 1);
    return (intptr_t)*bits;
}
intptr_t CreateCompatibleBitmap(intptr_t hdc, int32_t w, int32_t h) { return (intptr_t)calloc((size_t)w * h * 4 + 1, 1); }
int32_t DeleteObject(intptr_t obj) { if (obj > 64) free((void *)obj); return 1; }
intptr_t GetStockObject(int32_t which) { return which + 1; }
uint32_t GetPaletteEntries(intptr_t pal, uint32_t start, uint32_t n, int32_t *entries) {
    memset(entries, 0xFF, n * sizeof(int32_t)); /* every entry asked for, all white: icons come out blank */
    return n;
}
uint32_t GetSystemPaletteEntries(intptr_t hdc, uint32_t start, uint32_t n, int32_t *entries) { return GetPaletteEntries(0, start, n, entries); }
int32_t DrawIconEx(intptr_t hdc, int32_t x, int32_t y, intptr_t icon, int32_t cx, int32_t cy, uint32_t step, int32_t brush, int32_t flags) { return 1; }
int32_t DestroyIcon(intptr_t icon) { return 1; }
int32_t GetObject(intptr_t obj, int32_t cb, void *out) { return 0; }
intptr_t ExtractIconEx(const char *file, int32_t index, intptr_t *large, intptr_t *small, uint32_t n) {
    *large = *small = 1;
    return 1;
}
/* SHFILEINFO starts with the icon handle; any non-zero handle will do. */
uint32_t SHGetFileInfo(const char *path, uint32_t attr, uint8_t *info, uint32_t cb, uint32_t flags) {
    if (info && cb >= 4) { int32_t h = (flags & 1) ? 2 : 1; memcpy(info, &h, 4); }
    return 1;
}
