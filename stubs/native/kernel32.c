/* Native replacement (not Windows): kernel32 functions called by the product, built by build.sh
 * into out/libkernel32.so. Only what is called: LoadLibraryA (ToolsAddin's Win32.api_LoadLibrary).
 * A .NET DLL cannot be mapped like a Windows module here, so the call answers a stable non-zero
 * pseudo handle for an existing file and 0 (failure, as on Windows) for a missing one. */
#include <sys/stat.h>

int LoadLibraryA(const char *fileName)
{
    struct stat st;
    unsigned int h = 5381;
    const char *p;
    if (fileName == 0 || stat(fileName, &st) != 0)
        return 0;
    for (p = fileName; *p; p++)
        h = h * 33u + (unsigned char)*p;
    return (int)((h & 0x7fff0000u) | 0x10000u);
}
