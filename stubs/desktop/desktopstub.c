/* Stand-in for the Windows desktop behind AirMouse's user32, kernel32 and shell32 P/Invokes:
 * only the entry points that AirMouse/src calls. Mono maps those DLL
 * names here with the <dllmap> entries of src/app.config.
 *
 * It keeps a cursor position and a ShowCursor count, appends one line per input or window call
 * (its name without the A suffix, then its arguments in decimal, space separated) to the file
 * named by AIRMOUSE_USER32_LOG, and reads its desktop's windows from the file named by
 * AIRMOUSE_DESKTOP, read again at every call: a line a window, "handle,process id,title" (the
 * title is the rest of the line); the first line is the foreground window. Its windows are
 * visible top-level windows with no class, owner, children or icon. Queries are not logged.
 *
 * On Mono under Linux "Declare Auto" is Ansi (UTF-8 char*) and its name is tried as written, then
 * with "A" appended; so the A names alone serve both the Auto and the explicit "...A" declares.
 * Handles travel as Integer or IntPtr in the declares; both are read here as int.
 */
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAXWIN 64
struct win { int hwnd, pid; char title[256]; };

static int cursorX, cursorY, showCount, errorMode;

static void logcall(const char *fmt, ...)
{
    const char *path = getenv("AIRMOUSE_USER32_LOG");
    FILE *f;
    va_list ap;
    if (!path || !*path || !(f = fopen(path, "a"))) return;
    va_start(ap, fmt);
    vfprintf(f, fmt, ap);
    va_end(ap);
    fputc('\n', f);
    fclose(f);
}

static int load(struct win *w)
{
    const char *path = getenv("AIRMOUSE_DESKTOP");
    char line[512], *c1, *c2;
    int n = 0;
    FILE *f;
    if (!path || !(f = fopen(path, "r"))) return 0;
    while (n < MAXWIN && fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        if (!(c1 = strchr(line, ',')) || !(c2 = strchr(c1 + 1, ','))) continue;
        w[n].hwnd = atoi(line);
        w[n].pid = atoi(c1 + 1);
        snprintf(w[n].title, sizeof w[n].title, "%s", c2 + 1);
        n++;
    }
    fclose(f);
    return n;
}

/* index of hwnd on the desktop, or -1 */
static int find(struct win *w, int n, int hwnd)
{
    for (int i = 0; i < n; i++)
        if (w[i].hwnd == hwnd) return i;
    return -1;
}

static int listed(int hwnd)
{
    struct win w[MAXWIN];
    return find(w, load(w), hwnd) >= 0;
}

/* ---- kernel32 ---- */

unsigned int SetErrorMode(unsigned int mode)
{
    unsigned int old = errorMode;
    errorMode = mode;
    return old;
}

/* ---- user32: input and cursor ---- */

void keybd_event(unsigned char vk, unsigned char scan, int flags, int extra)
{
    logcall("keybd_event %d %d %d %d", vk, scan, flags, extra);
}

void mouse_event(int flags, int dx, int dy, int data, intptr_t extra)
{
    if ((flags & 0x0001) && !(flags & 0x8000)) { /* MOUSEEVENTF_MOVE, relative */
        cursorX += dx;
        cursorY += dy;
    }
    logcall("mouse_event %d %d %d %d %ld", flags, dx, dy, data, (long)extra);
}

int ShowCursor(int show)
{
    showCount += show ? 1 : -1;
    logcall("ShowCursor %d", show ? 1 : 0);
    return showCount;
}

struct cursorinfo { uint32_t cbSize, flags; intptr_t hCursor; int32_t x, y; };

intptr_t GetCursorInfo(struct cursorinfo *ci)
{
    ci->flags = showCount >= 0 ? 1 : 0; /* CURSOR_SHOWING */
    ci->hCursor = 0;                    /* no cursor shapes here */
    ci->x = cursorX;
    ci->y = cursorY;
    return 1;
}

intptr_t LoadCursorA(intptr_t instance, intptr_t name)
{
    return 0; /* no cursor shapes here */
}

intptr_t SystemParametersInfoA(unsigned int action, unsigned int param, void *pv, unsigned int ini)
{
    if (action != 114) return 0; /* SPI_GETSCREENSAVERRUNNING: no screen saver here */
    *(int *)pv = 0;
    return 1;
}

/* ---- user32: windows ---- */

intptr_t GetForegroundWindow(void)
{
    struct win w[MAXWIN];
    return load(w) ? w[0].hwnd : 0;
}

intptr_t GetWindowThreadProcessId(int hwnd, intptr_t *pid)
{
    struct win w[MAXWIN];
    int i = find(w, load(w), hwnd);
    if (pid) *pid = i < 0 ? 0 : w[i].pid;
    return i < 0 ? 0 : w[i].pid; /* no threads here: the process id stands for its thread */
}

intptr_t EnumWindows(int (*cb)(intptr_t, intptr_t), int lparam)
{
    struct win w[MAXWIN];
    int n = load(w);
    for (int i = 0; i < n; i++)
        if (!cb(w[i].hwnd, lparam)) break;
    return 1;
}

intptr_t EnumChildWindows(int parent, int (*cb)(intptr_t, intptr_t), intptr_t lparam)
{
    return 0; /* no child windows */
}

/* FindWindow(NULL, NULL) is the top window; a class name never matches (no classes here). */
intptr_t FindWindowA(const char *cls, const char *name)
{
    struct win w[MAXWIN];
    int n = load(w);
    if (cls) return 0;
    for (int i = 0; i < n; i++)
        if (!name || !strcmp(name, w[i].title)) return w[i].hwnd;
    return 0;
}

/* GetTopWindow(NULL) is the top of the desktop; its windows have no children. */
intptr_t GetTopWindow(int hwnd)
{
    return hwnd ? 0 : GetForegroundWindow();
}

intptr_t GetWindow(int hwnd, int cmd)
{
    struct win w[MAXWIN];
    int n = load(w), i = find(w, n, hwnd);
    if (i < 0) return 0;
    if (cmd == 0) return w[0].hwnd;                     /* GW_HWNDFIRST */
    if (cmd == 2) return i + 1 < n ? w[i + 1].hwnd : 0; /* GW_HWNDNEXT */
    return 0;                                           /* GW_OWNER and the rest: none */
}

intptr_t GetParent(int hwnd) { return 0; }

intptr_t IsWindowVisible(int hwnd) { return listed(hwnd); }

intptr_t GetWindowLongA(int hwnd, int index)
{
    return index == -16 && listed(hwnd) ? 0x10000000 : 0; /* GWL_STYLE: WS_VISIBLE */
}

intptr_t GetClassLongA(int hwnd, int index) { return 0; }
intptr_t GetClassLongPtrA(int hwnd, int index) { return 0; }

intptr_t GetClassNameA(int hwnd, char *buf, int size)
{
    if (size > 0) buf[0] = 0;
    return 0;
}

intptr_t GetWindowTextLengthA(int hwnd)
{
    struct win w[MAXWIN];
    int i = find(w, load(w), hwnd);
    return i < 0 ? 0 : (intptr_t)strlen(w[i].title);
}

intptr_t GetWindowTextA(int hwnd, char *buf, int size)
{
    struct win w[MAXWIN];
    int i = find(w, load(w), hwnd);
    if (size <= 0) return 0;
    snprintf(buf, size, "%s", i < 0 ? "" : w[i].title);
    return (intptr_t)strlen(buf);
}

intptr_t SendMessageA(int hwnd, unsigned int msg, intptr_t wparam, intptr_t lparam)
{
    logcall("SendMessage %d %u %ld %ld", hwnd, msg, (long)wparam, (long)lparam);
    return 0; /* no window procedure answers here */
}

intptr_t PostMessageA(int hwnd, unsigned int msg, int wparam, int lparam)
{
    logcall("PostMessage %d %u %d %d", hwnd, msg, wparam, lparam);
    return listed(hwnd);
}

intptr_t SetForegroundWindow(int hwnd)
{
    logcall("SetForegroundWindow %d", hwnd);
    return listed(hwnd);
}

intptr_t OpenIcon(int hwnd)
{
    logcall("OpenIcon %d", hwnd);
    return listed(hwnd);
}
