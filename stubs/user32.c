/*
 * Stand-in for Windows' user32.dll, so that the program runs under Mono on Linux, where it is
 * loaded as libuser32.so from the folder of the exe. It holds only the entry points the program
 * calls. There are no real windows: they are a plain text table in the file named by the
 * environment variable USER32_WINDOWS (no variable or no file: no windows), one window a line,
 * fields separated by tabs:
 *   handle  parent (0: top-level)  class  left  top  right  bottom  visible  enabled  text
 * Lines stand in z-order, topmost first; the first top-level window is the foreground window.
 * Every call reads the file afresh and keeps no state; WM_SETTEXT rewrites the file.
 * Lengths and buffers count bytes of UTF-8 text.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>

#define WM_SETTEXT 0x0C
#define WM_GETTEXT 0x0D
#define WM_GETTEXTLENGTH 0x0E

typedef int (*WNDENUMPROC)(int hwnd, int lParam);
typedef struct { int left, top, right, bottom; } RECT;
typedef struct { int x, y; } POINT;
typedef struct {
    int handle, parent, left, top, right, bottom, visible, enabled;
    char cls[256];
    char *line, *text;
} Window;
typedef struct { Window *w; int n; } Table;

static Table load(void)
{
    Table t = { NULL, 0 };
    const char *path = getenv("USER32_WINDOWS");
    FILE *f = path ? fopen(path, "r") : NULL;
    char *line = NULL;
    size_t size = 0;
    if (!f) return t;
    while (getline(&line, &size, f) >= 0) {
        Window w = { 0 };
        int end = 0;
        line[strcspn(line, "\r\n")] = 0;
        if (sscanf(line, "%d\t%d\t%255[^\t]\t%d\t%d\t%d\t%d\t%d\t%d%n", &w.handle, &w.parent, w.cls,
                   &w.left, &w.top, &w.right, &w.bottom, &w.visible, &w.enabled, &end) < 9)
            continue;
        w.line = line;
        w.text = line + end + (line[end] == '\t');
        t.w = realloc(t.w, (t.n + 1) * sizeof(Window));
        t.w[t.n++] = w;
        line = NULL;
        size = 0;
    }
    free(line);
    fclose(f);
    return t;
}

static void unload(Table *t)
{
    for (int i = 0; i < t->n; i++) free(t->w[i].line);
    free(t->w);
}

static Window *find(Table *t, int hwnd)
{
    for (int i = 0; i < t->n; i++)
        if (t->w[i].handle == hwnd) return &t->w[i];
    return NULL;
}

static int save(Table *t)
{
    const char *path = getenv("USER32_WINDOWS");
    char tmp[4096];
    snprintf(tmp, sizeof tmp, "%s.XXXXXX", path);
    int fd = mkstemp(tmp);
    FILE *f = fd < 0 ? NULL : fdopen(fd, "w");
    if (!f) return 0;
    for (int i = 0; i < t->n; i++) {
        Window *w = &t->w[i];
        fprintf(f, "%d\t%d\t%s\t%d\t%d\t%d\t%d\t%d\t%d\t%s\n", w->handle, w->parent, w->cls,
                w->left, w->top, w->right, w->bottom, w->visible, w->enabled, w->text);
    }
    fclose(f);
    return rename(tmp, path) == 0;
}

/* Copies at most size - 1 bytes and a terminator; returns the bytes copied. */
static int copy(char *buffer, int size, const char *s)
{
    int n = (int)strlen(s);
    if (size <= 0) return 0;
    if (n > size - 1) n = size - 1;
    memcpy(buffer, s, n);
    buffer[n] = 0;
    return n;
}

/* Static, for the calls inside this file: Mono's own libMonoSupportW also exports SendMessageA. */
static int message(int hwnd, int msg, int wParam, char *lParam)
{
    Table t = load();
    Window *w = find(&t, hwnd);
    int result = 0;
    if (w && msg == WM_GETTEXTLENGTH) result = (int)strlen(w->text);
    if (w && msg == WM_GETTEXT) result = copy(lParam, wParam, w->text);
    if (w && msg == WM_SETTEXT) {
        w->text = lParam;
        result = save(&t);
    }
    unload(&t);
    return result;
}

static int holds(Window *w, POINT p)
{
    return w->visible && p.x >= w->left && p.x < w->right && p.y >= w->top && p.y < w->bottom;
}

int EnumWindows(WNDENUMPROC callback, int lParam)
{
    Table t = load();
    for (int i = 0; i < t.n; i++)
        if (t.w[i].parent == 0 && !callback(t.w[i].handle, lParam)) break;
    unload(&t);
    return 1;
}

static int enumChildren(Table *t, int parent, WNDENUMPROC callback, int lParam)
{
    for (int i = 0; i < t->n; i++)
        if (t->w[i].parent == parent && t->w[i].handle != parent)
            if (!callback(t->w[i].handle, lParam) || !enumChildren(t, t->w[i].handle, callback, lParam))
                return 0;
    return 1;
}

int EnumChildWindows(int hwndParent, WNDENUMPROC callback, int lParam)
{
    Table t = load();
    enumChildren(&t, hwndParent, callback, lParam);
    unload(&t);
    return 1;
}

int GetClassNameA(int hwnd, char *buffer, int size)
{
    Table t = load();
    Window *w = find(&t, hwnd);
    int n = w ? copy(buffer, size, w->cls) : 0;
    unload(&t);
    return n;
}

int GetWindowTextA(int hwnd, char *buffer, int size)
{
    return message(hwnd, WM_GETTEXT, size, buffer);
}

int GetWindowTextLengthA(int hwnd)
{
    return message(hwnd, WM_GETTEXTLENGTH, 0, NULL);
}

int GetWindowRect(int hwnd, RECT *rect)
{
    Table t = load();
    Window *w = find(&t, hwnd);
    if (w) *rect = (RECT){ w->left, w->top, w->right, w->bottom };
    unload(&t);
    return w != NULL;
}

/* Gives the visible or the enabled flag of a window; 0 for an unknown handle. */
static int flag(int hwnd, int visible)
{
    Table t = load();
    Window *w = find(&t, hwnd);
    int set = w && (visible ? w->visible : w->enabled);
    unload(&t);
    return set;
}

int IsWindowEnabled(int hwnd)
{
    return flag(hwnd, 0);
}

int IsWindowVisible(int hwnd)
{
    return flag(hwnd, 1);
}

int WindowFromPoint(POINT p)
{
    Table t = load();
    int found = 0;
    for (int i = 0; i < t.n && !found; i++)
        if (t.w[i].parent == 0 && holds(&t.w[i], p)) found = t.w[i].handle;
    for (int deeper = found; deeper;) {
        deeper = 0;
        for (int i = 0; i < t.n && !deeper; i++)
            if (t.w[i].parent == found && t.w[i].handle != found && holds(&t.w[i], p))
                found = deeper = t.w[i].handle;
    }
    unload(&t);
    return found;
}

int GetForegroundWindow(void)
{
    Table t = load();
    int found = 0;
    for (int i = 0; i < t.n && !found; i++)
        if (t.w[i].parent == 0) found = t.w[i].handle;
    unload(&t);
    return found;
}

int SendMessageA(int hwnd, int msg, int wParam, intptr_t lParam)
{
    return message(hwnd, msg, wParam, (char *)lParam);
}
