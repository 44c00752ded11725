/* Stand-in for the device's DocreaderWCE.dll (called by 015 DocReader.vb through Declare ... Lib
 * "DocreaderWCE.dll"): DocReaderGetAsXml(file, password) returns the presentation's text as the
 * reader's XML in a BSTR. The work is done by the managed DocreaderStandIn.dll beside this library
 * (DocumentFormat.OpenXml); on the first call this shim loads it into the running Mono domain and
 * lets it hand back the function pointer. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <string.h>

extern void *mono_get_root_domain(void);
extern void *mono_domain_assembly_open(void *domain, const char *name);
extern void *mono_assembly_get_image(void *assembly);
extern void *mono_class_from_name(void *image, const char *name_space, const char *name);
extern void *mono_class_get_method_from_name(void *klass, const char *name, int param_count);
extern void *mono_runtime_invoke(void *method, void *obj, void **params, void **exc);

typedef void *(*get_as_xml_t)(const char *file, const char *password);
static void *fns[1];

static int ready(void)
{
    static int tried;
    if (fns[0]) return 1;
    if (tried) return 0;
    tried = 1;
    Dl_info info;
    char path[4096] = "";
    if (dladdr((void *)ready, &info) && info.dli_fname && strlen(info.dli_fname) < sizeof path - 32) {
        strcpy(path, info.dli_fname);
        char *slash = strrchr(path, '/');
        if (slash) slash[1] = 0; else path[0] = 0;
    }
    strcat(path, "DocreaderStandIn.dll");
    void *assembly = mono_domain_assembly_open(mono_get_root_domain(), path);
    if (!assembly) return 0;
    void *klass = mono_class_from_name(mono_assembly_get_image(assembly), "DocreaderStandIn", "Exports");
    void *method = klass ? mono_class_get_method_from_name(klass, "Register", 1) : 0;
    if (!method) return 0;
    void *table = fns, *exc = 0, *args[1] = { &table };
    mono_runtime_invoke(method, 0, args, &exc);
    return fns[0] != 0;
}

void *DocReaderGetAsXml(const char *file, const char *password)
{
    return ready() ? ((get_as_xml_t)fns[0])(file, password) : 0;
}
