/* Stand-in for Windows' user32.dll, built as libuser32.so for Mono. It holds only what the
 * program calls. Under Mono a window handle is an X window id: the desktop is the X root window
 * and a client area is the X window's size. Window longs and parents live in this stand-in's own
 * table; no window is moved or reparented, so a form stays where Mono puts it. The file list has
 * no system image list here, so SendMessage does nothing. */
#include <limits.h>
#include <stdlib.h>
#include <X11/Xlib.h>

/* The table's slot for a window's parent, beside its GWL_ indexes. */
#define PARENT_SLOT INT_MIN

typedef struct {
    int left, top, right, bottom;
} RECT;

typedef struct {
    int hwnd, index, value;
} WindowLong;

static Display *display;
static WindowLong *longs;
static int long_count;

static Display *open_display(void)
{
    if (!display)
        display = XOpenDisplay(NULL);
    return display;
}

/* A handle that is no window is an error answer, not the end of the process. */
static int ignore_error(Display *d, XErrorEvent *e)
{
    (void)d;
    (void)e;
    return 0;
}

static WindowLong *find_long(int hwnd, int index)
{
    for (int i = 0; i < long_count; i++)
        if (longs[i].hwnd == hwnd && longs[i].index == index)
            return &longs[i];
    longs = realloc(longs, (long_count + 1) * sizeof *longs);
    longs[long_count] = (WindowLong){hwnd, index, 0};
    return &longs[long_count++];
}

static int set_long(int hwnd, int index, int value)
{
    WindowLong *entry = find_long(hwnd, index);
    int old = entry->value;
    entry->value = value;
    return old;
}

int GetDesktopWindow(void)
{
    return open_display() ? (int)DefaultRootWindow(display) : 0;
}

int GetClientRect(int hwnd, RECT *rect)
{
    Window root;
    int x, y;
    unsigned width, height, border, depth;
    Status found;
    int (*previous)(Display *, XErrorEvent *);

    if (!open_display())
        return 0;
    previous = XSetErrorHandler(ignore_error);
    found = XGetGeometry(display, (Window)(unsigned)hwnd, &root, &x, &y, &width, &height, &border, &depth);
    XSync(display, False);
    XSetErrorHandler(previous);
    if (!found)
        return 0;
    rect->left = rect->top = 0;
    rect->right = (int)width;
    rect->bottom = (int)height;
    return 1;
}

int GetWindowLong(int hwnd, int index)
{
    return find_long(hwnd, index)->value;
}

int SetWindowLong(int hwnd, int index, int value)
{
    return set_long(hwnd, index, value);
}

int SetParent(int child, int parent)
{
    return set_long(child, PARENT_SLOT, parent);
}

int SetWindowPos(int hwnd, int after, int x, int y, int cx, int cy, int flags)
{
    (void)hwnd, (void)after, (void)x, (void)y, (void)cx, (void)cy, (void)flags;
    return 1;
}

int SendMessage(void *hwnd, int msg, int wparam, int lparam)
{
    (void)hwnd, (void)msg, (void)wparam, (void)lparam;
    return 0;
}

int DestroyIcon(int icon)
{
    (void)icon;
    return 1;
}
