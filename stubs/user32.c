/* Stand-in for Windows' user32.dll under Mono on Linux: the host's window manager is not
 * rebuilt. Mono loads this libuser32.so for DllImport "user32" / "user32.dll" when it lies
 * beside the calling assembly. Only the functions that the libraries reach are here. */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

/* No desktop window handle: Graphics.FromHwnd(0) then gives the screen. */
intptr_t GetDesktopWindow(void) { return 0; }

/* No key is held down. */
int GetAsyncKeyState(int vKey) { (void)vKey; return 0; }

/* No window of this process is the foreground window. */
intptr_t GetForegroundWindow(void) { return 0; }

/* Native windows get no messages here; Mono's own window layer handles them. */
intptr_t SendMessage(intptr_t hWnd, int msg, intptr_t wParam, intptr_t lParam)
{ (void)hWnd; (void)msg; (void)wParam; (void)lParam; return 0; }

/* No native mouse capture to release. */
int ReleaseCapture(void) { return 1; }

/* Window properties: a small table of (window, name) -> data. */
struct prop { intptr_t hwnd; char *name; intptr_t data; struct prop *next; };
static struct prop *props;

static struct prop **find_prop(intptr_t hWnd, const char *name)
{
    struct prop **p = &props;
    while (*p && !((*p)->hwnd == hWnd && strcmp((*p)->name, name) == 0)) p = &(*p)->next;
    return p;
}

int SetProp(intptr_t hWnd, const char *name, intptr_t data)
{
    struct prop **p;
    if (!name) return 0;
    p = find_prop(hWnd, name);
    if (!*p) {
        *p = calloc(1, sizeof(struct prop));
        if (!*p) return 0;
        (*p)->hwnd = hWnd;
        (*p)->name = strdup(name);
    }
    (*p)->data = data;
    return 1;
}

intptr_t RemoveProp(intptr_t hWnd, const char *name)
{
    struct prop **p, *found;
    intptr_t data;
    if (!name) return 0;
    p = find_prop(hWnd, name);
    if (!*p) return 0;
    found = *p;
    data = found->data;
    *p = found->next;
    free(found->name);
    free(found);
    return data;
}
