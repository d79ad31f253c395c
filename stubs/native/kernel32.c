/* Stand-in for kernel32.dll's library loading (Windows only): LoadLibrary, GetProcAddress and
 * FreeLibrary over dlopen, dlsym and dlclose, so the project's own plug-in loading code runs on
 * shared libraries such as the stand-in plug-in. A path written with "\" is retried with "/". */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdlib.h>
#include <string.h>

#define WINAPI __attribute__((visibility("default")))

WINAPI void *LoadLibraryA(const char *file)
{
    if (!file) return NULL;
    void *h = dlopen(file, RTLD_NOW | RTLD_LOCAL);
    if (!h && strchr(file, '\\')) {
        char *p = strdup(file);
        for (char *c = p; *c; c++) if (*c == '\\') *c = '/';
        h = dlopen(p, RTLD_NOW | RTLD_LOCAL);
        free(p);
    }
    return h;
}

WINAPI void *LoadLibrary(const char *file) { return LoadLibraryA(file); }

WINAPI void *GetProcAddress(void *module, const char *name) { return module && name ? dlsym(module, name) : NULL; }

WINAPI int FreeLibrary(void *module) { return module && dlclose(module) == 0; }
