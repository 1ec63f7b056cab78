/* Stand-in for Windows' user32.dll and the shell's taskbar, so that HideD's APIs run on Linux.
   It exports the seven entry points that APIs' own code calls. Its desktop is desktop.txt in the
   current directory, one window a line: "handle parent shown class caption" (parent 0 for a
   top-level window; shown 1 or 0; the caption is the rest of the line and may be empty).
   Each call reads the file; ShowWindow writes it back. */
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <unistd.h>

#define MAX_WINDOWS 64

typedef struct {
    long handle, parent;
    int shown;
    char cls[64], caption[256];
} Window;

typedef int (*EnumThreadProc)(intptr_t hwnd, intptr_t lParam);

static int load(Window *windows) {
    FILE *f = fopen("desktop.txt", "r");
    char line[512];
    int n = 0, used = 0;
    if (!f) return 0;
    while (n < MAX_WINDOWS && fgets(line, sizeof line, f)) {
        Window *w = &windows[n];
        line[strcspn(line, "\r\n")] = 0;
        if (sscanf(line, "%ld %ld %d %63s%n", &w->handle, &w->parent, &w->shown, w->cls, &used) < 4) continue;
        snprintf(w->caption, sizeof w->caption, "%s", line[used] ? line + used + 1 : "");
        n++;
    }
    fclose(f);
    return n;
}

static void save(const Window *windows, int n) {
    FILE *f = fopen("desktop.txt", "w");
    if (!f) return;
    for (int i = 0; i < n; i++) {
        const Window *w = &windows[i];
        fprintf(f, "%ld %ld %d %s%s%s\n", w->handle, w->parent, w->shown, w->cls, *w->caption ? " " : "", w->caption);
    }
    fclose(f);
}

static Window *find(Window *windows, int n, intptr_t hwnd) {
    for (int i = 0; i < n; i++)
        if (hwnd && windows[i].handle == hwnd) return &windows[i];
    return NULL;
}

intptr_t FindWindowEx(intptr_t parent, intptr_t childAfter, const char *cls, const char *caption) {
    Window windows[MAX_WINDOWS];
    int n = load(windows), i = 0;
    if (childAfter) {
        while (i < n && windows[i].handle != childAfter) i++;
        i++;
    }
    for (; i < n; i++)
        if (windows[i].parent == parent && (!cls || !strcmp(cls, windows[i].cls)) &&
            (!caption || !strcmp(caption, windows[i].caption)))
            return windows[i].handle;
    return 0;
}

int FindWindowA(const char *cls, const char *caption) {
    return (int)FindWindowEx(0, 0, cls, caption);
}

int ShowWindow(intptr_t hwnd, int cmdShow) {
    Window windows[MAX_WINDOWS];
    int n = load(windows), wasShown;
    Window *w = find(windows, n, hwnd);
    if (!w) return 0;
    wasShown = w->shown;
    w->shown = cmdShow != 0;
    save(windows, n);
    return wasShown;
}

intptr_t GetParent(intptr_t hwnd) {
    Window windows[MAX_WINDOWS];
    Window *w = find(windows, load(windows), hwnd);
    return w ? w->parent : 0;
}

unsigned int GetWindowThreadProcessId(intptr_t hwnd, int *processId) {
    Window windows[MAX_WINDOWS];
    if (!find(windows, load(windows), hwnd)) return 0;
    if (processId) *processId = getpid();
    return getpid();
}

int EnumThreadWindows(int threadId, EnumThreadProc proc, intptr_t lParam) {
    Window windows[MAX_WINDOWS];
    int n = load(windows);
    if (threadId != getpid()) return 0;
    for (int i = 0; i < n; i++)
        if (windows[i].parent == 0 && !proc(windows[i].handle, lParam)) break;
    return 1;
}

int GetWindowText(intptr_t hwnd, char *text, int count) {
    Window windows[MAX_WINDOWS];
    Window *w = find(windows, load(windows), hwnd);
    if (count <= 0) return 0;
    snprintf(text, count, "%s", w ? w->caption : "");
    return (int)strlen(text);
}
