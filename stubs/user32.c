/* Stand-in for Windows' user32.dll under Mono on Linux: the host's window manager is not
 * rebuilt. Mono loads this libuser32.so for DllImport "user32" / "user32.dll" when it lies
 * beside the calling assembly. Only the functions that the libraries reach are here.
 * GetForegroundWindow and SendMessage hand on to Mono's own window layer
 * (System.Windows.Forms.XplatUI), reached through the Mono runtime's embedding functions,
 * which the mono executable exports: they are left to the loader. */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

typedef struct _MonoObject MonoObject;
typedef struct _MonoMethod MonoMethod;
void *mono_image_loaded(const char *name);
void *mono_class_from_name(void *image, const char *name_space, const char *name);
MonoMethod *mono_class_get_method_from_name(void *klass, const char *name, int param_count);
MonoObject *mono_runtime_invoke(MonoMethod *method, void *obj, void **params, MonoObject **exc);
void *mono_object_unbox(MonoObject *obj);

/* A method of System.Windows.Forms' class cls, or NULL when that assembly is not loaded. */
static MonoMethod *swf_method(const char *cls, const char *name, int param_count)
{
    void *image = mono_image_loaded("System.Windows.Forms"), *klass;
    if (!image) return NULL;
    klass = mono_class_from_name(image, "System.Windows.Forms", cls);
    return klass ? mono_class_get_method_from_name(klass, name, param_count) : NULL;
}

/* Calls method on obj (NULL for a static one); NULL when it throws or returns Nothing. */
static MonoObject *invoke(MonoMethod *method, void *obj, void **params)
{
    MonoObject *exc = NULL, *result;
    if (!method) return NULL;
    result = mono_runtime_invoke(method, obj, params, &exc);
    return exc ? NULL : result;
}

static intptr_t unbox_intptr(MonoObject *boxed)
{
    return boxed ? *(intptr_t *)mono_object_unbox(boxed) : 0;
}

/* No desktop window handle: Graphics.FromHwnd(0) then gives the screen. */
intptr_t GetDesktopWindow(void) { return 0; }

/* The keyboard is a device: no key is held down. */
int GetAsyncKeyState(int vKey) { (void)vKey; return 0; }

/* The top-level window that holds the keyboard focus: XplatUI.GetFocus, then that control's
 * TopLevelControl; 0 when no control has the focus. */
intptr_t GetForegroundWindow(void)
{
    static MonoMethod *get_focus, *from_handle, *top_level, *handle;
    intptr_t focus;
    void *args[1];
    MonoObject *control;
    if (!get_focus) {
        get_focus = swf_method("XplatUI", "GetFocus", 0);
        from_handle = swf_method("Control", "FromHandle", 1);
        top_level = swf_method("Control", "get_TopLevelControl", 0);
        handle = swf_method("Control", "get_Handle", 0);
    }
    focus = unbox_intptr(invoke(get_focus, NULL, NULL));
    if (!focus) return 0;
    args[0] = &focus;
    control = invoke(from_handle, NULL, args);
    if (control) control = invoke(top_level, control, NULL);
    return control ? unbox_intptr(invoke(handle, control, NULL)) : 0;
}

/* Delivers the message to the window through XplatUI.SendMessage and returns its result. */
intptr_t SendMessage(intptr_t hWnd, int msg, intptr_t wParam, intptr_t lParam)
{
    static MonoMethod *send;
    void *args[4] = { &hWnd, &msg, &wParam, &lParam };
    if (!send) send = swf_method("XplatUI", "SendMessage", 4);
    return unbox_intptr(invoke(send, NULL, args));
}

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
