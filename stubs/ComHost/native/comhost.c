/* Native stand-in for the Windows CE libraries that 019 imports by DllImport:
 * Selmelin.CFCOM.1632.dll (ordinals #1-#20, exported here as cf1..cf20, mapped by <dllentry> in
 * Selmelin.CFCOM.dll.config) and the coredll window calls of ComControl. Each export forwards to
 * the managed COM host (ComHost.dll beside this file, class ComHost.Bridge): on the first call the
 * host fills a table of function pointers, reached through Mono's embedding API. Every slot takes
 * six pointer-sized arguments and returns one; unused arguments are zero.
 * Built by stubs/ComHost/ComHost.csproj with gcc; the running mono supplies the mono_* symbols. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <pthread.h>
#include <stdint.h>
#include <string.h>
#include <mono/metadata/appdomain.h>
#include <mono/metadata/assembly.h>
#include <mono/metadata/class.h>
#include <mono/metadata/object.h>
#include <mono/metadata/threads.h>

#define SLOTS 64
typedef intptr_t P;
typedef P (*slot_fn)(P, P, P, P, P, P);
/* slot 0 is nonzero while the host's table is filled; the host clears it when its domain goes
 * away, after which calls fail with E_FAIL (finalizers at unload) and load nothing. */
static volatile slot_fn table[SLOTS];
static volatile int filled;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static void load(void)
{
    pthread_mutex_lock(&lock);
    if (!filled) {
        MonoDomain *domain = mono_domain_get();
        MonoAssemblyName *name = mono_assembly_name_new("ComHost");
        MonoAssembly *assembly = mono_assembly_loaded(name);
        Dl_info info;
        if (!assembly && dladdr((void *)load, &info)) {
            char path[4096];
            strncpy(path, info.dli_fname, sizeof path - 16);
            path[sizeof path - 16] = 0;
            char *slash = strrchr(path, '/');
            strcpy(slash ? slash + 1 : path, "ComHost.dll");
            assembly = mono_domain_assembly_open(domain, path);
        }
        MonoClass *bridge = assembly ? mono_class_from_name(mono_assembly_get_image(assembly), "ComHost", "Bridge") : NULL;
        MonoMethod *fill = bridge ? mono_class_get_method_from_name(bridge, "Fill", 2) : NULL;
        void *t = (void *)table;
        int n = SLOTS;
        void *args[2] = { &t, &n };
        if (fill) mono_runtime_invoke(fill, NULL, args, NULL);
        filled = table[0] != 0;
    }
    pthread_mutex_unlock(&lock);
}

static P call(int slot, P a, P b, P c, P d, P e, P f)
{
    if (!filled) load();
    slot_fn fn = table[0] ? table[slot] : NULL;
    return fn ? fn(a, b, c, d, e, f) : (P)(int)0x80004005;
}

#define A(x) ((P)(x))
int cf1(uint32_t type, P *variant) { return call(1, A(type), A(variant), 0, 0, 0, 0); }
int cf2(void *memory) { return call(2, A(memory), 0, 0, 0, 0, 0); }
int cf3(uint16_t type, void *value, uint32_t size, P *variant) { return call(3, A(type), A(value), A(size), A(variant), 0, 0); }
int cf4(P variant, uint16_t *type, void *value, uint32_t *size) { return call(4, variant, A(type), A(value), A(size), 0, 0); }
int cf5(P handle) { return call(5, handle, 0, 0, 0, 0, 0); }
int cf6(P array, int *index, int count, P variant) { return call(6, array, A(index), A(count), variant, 0, 0); }
int cf7(P array, int *index, int count, P *variant) { return call(7, array, A(index), A(count), A(variant), 0, 0); }
int cf8(const char *progID, P *dispatch) { return call(8, A(progID), A(dispatch), 0, 0, 0, 0); }
int cf9(P dispatch, const char *name, uint16_t flags, P args, P *result, P *excep) { return call(9, dispatch, A(name), A(flags), args, A(result), A(excep)); }
int cf10(P dispatch, P *enumerator) { return call(10, dispatch, A(enumerator), 0, 0, 0, 0); }
int cf11(P enumerator, P *item) { return call(11, enumerator, A(item), 0, 0, 0, 0); }
int cf12(P enumerator) { return call(12, enumerator, 0, 0, 0, 0, 0); }
int cf13(P dispatch) { return call(13, dispatch, 0, 0, 0, 0, 0); }
int cf14(P dispatch) { return call(14, dispatch, 0, 0, 0, 0, 0); }
int cf15(int hr, P *text) { return call(15, A(hr), A(text), 0, 0, 0, 0); }
int cf16(P dispatch, P hwnd, uint32_t *cookie) { return call(16, dispatch, hwnd, A(cookie), 0, 0, 0); }
int cf17(P dispatch, uint32_t cookie) { return call(17, dispatch, A(cookie), 0, 0, 0, 0); }
int cf18(P parent, const char *progID, P *hwnd, P *dispatch) { return call(18, parent, A(progID), A(hwnd), A(dispatch), 0, 0); }
int cf19(P dispatch, P *name, void *iid) { return call(19, dispatch, A(name), A(iid), 0, 0, 0); }
int cf20(const char *license) { return call(20, A(license), 0, 0, 0, 0, 0); }

/* coredll */
P GetCapture(void) { return call(21, 0, 0, 0, 0, 0, 0); }
P SetFocus(P hwnd) { return call(22, hwnd, 0, 0, 0, 0, 0); }
int MoveWindow(P hwnd, int x, int y, int width, int height, int repaint) { return call(23, hwnd, A(x), A(y), A(width), A(height), A(repaint)); }
int DestroyWindow(P hwnd) { return call(24, hwnd, 0, 0, 0, 0, 0); }

/* the slot table for native/doclist.c */
P comhost_call(int slot, P a, P b, P c, P d, P e, P f) { return call(slot, a, b, c, d, e, f); }
