/* Stand-in for the device's native ziphelper.dll (called by 015 Tools/Zip.vb through Declare ... Lib
 * "ziphelper.dll"). The zip work is done by the managed ZipHelperStandIn.dll beside this library
 * (SharpZipLib); on the first call this shim loads it into the running Mono domain and lets it hand
 * back one function pointer per export. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <string.h>

extern void *mono_get_root_domain(void);
extern void *mono_domain_assembly_open(void *domain, const char *name);
extern void *mono_assembly_get_image(void *assembly);
extern void *mono_class_from_name(void *image, const char *name_space, const char *name);
extern void *mono_class_get_method_from_name(void *klass, const char *name, int param_count);
extern void *mono_runtime_invoke(void *method, void *obj, void **params, void **exc);

enum { F_INIT, F_ADDFILE, F_ADDFOLDER, F_TERM, F_ITEM, F_OPEN, F_BASEDIR, F_UNCOMPRESS, F_TERMU, F_COUNT };
static void *fns[F_COUNT];

static int ready(void)
{
    static int tried;
    if (fns[F_COUNT - 1]) return 1;
    if (tried) return 0;
    tried = 1;
    Dl_info info;
    char path[4096] = "";
    if (dladdr((void *)ready, &info) && info.dli_fname && strlen(info.dli_fname) < sizeof path - 32) {
        strcpy(path, info.dli_fname);
        char *slash = strrchr(path, '/');
        if (slash) slash[1] = 0; else path[0] = 0;
    }
    strcat(path, "ZipHelperStandIn.dll");
    void *assembly = mono_domain_assembly_open(mono_get_root_domain(), path);
    if (!assembly) return 0;
    void *klass = mono_class_from_name(mono_assembly_get_image(assembly), "ZipHelperStandIn", "Exports");
    void *method = klass ? mono_class_get_method_from_name(klass, "Register", 1) : 0;
    if (!method) return 0;
    void *table = fns, *exc = 0, *args[1] = { &table };
    mono_runtime_invoke(method, 0, args, &exc);
    return fns[F_COUNT - 1] != 0;
}

typedef int (*fn_sp)(const char *, const void *);
typedef int (*fn_iss)(int, const char *, const char *);
typedef int (*fn_is)(int, const char *);
typedef int (*fn_i)(int);
typedef int (*fn_iip)(int, int, void *);
typedef int (*fn_iis)(int, int, const char *);

int InitZip(const char *file, const void *pw) { return ready() ? ((fn_sp)fns[F_INIT])(file, pw) : 0; }
int AddFile(int hz, const char *dest, const char *file) { return ready() ? ((fn_iss)fns[F_ADDFILE])(hz, dest, file) : -1; }
int AddFolder(int hz, const char *dest) { return ready() ? ((fn_is)fns[F_ADDFOLDER])(hz, dest) : -1; }
int TerminateZip(int hz) { return ready() ? ((fn_i)fns[F_TERM])(hz) : -1; }
int ReturnZipItem(int hz, int index, void *entry) { return ready() ? ((fn_iip)fns[F_ITEM])(hz, index, entry) : -1; }
int OpenArchive(const char *file, const void *pw) { return ready() ? ((fn_sp)fns[F_OPEN])(file, pw) : 0; }
int UnzipBaseDir(int hz, const char *dir) { return ready() ? ((fn_is)fns[F_BASEDIR])(hz, dir) : -1; }
int UnCompressItem(int hz, int index, const char *file) { return ready() ? ((fn_iis)fns[F_UNCOMPRESS])(hz, index, file) : -1; }
int TerminateZipU(int hz) { return ready() ? ((fn_i)fns[F_TERMU])(hz) : -1; }
