/* Stand-in for Windows' shell32.dll, built as libshell32.so for Mono. It holds only what
 * modFileIcons calls: SHGetFileInfo. There is no system image list here: a file's icon index is
 * the place of its extension in this stand-in's own table, so one extension keeps one index. */
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define SHGFI_ICON 0x100
#define ICON_HANDLE 1

typedef struct {
    int hIcon;
    int iIcon;
    int dwAttributes;
    char szDisplayName[260];
    char szTypeName[80];
} SHFILEINFO;

static char **extensions;
static int extension_count;

static int extension_index(const char *path)
{
    const char *name = path, *dot;
    for (const char *p = path; *p; p++)
        if (*p == '\\' || *p == '/')
            name = p + 1;
    dot = strrchr(name, '.');
    if (!dot)
        dot = "";
    for (int i = 0; i < extension_count; i++)
        if (strcasecmp(extensions[i], dot) == 0)
            return i;
    extensions = realloc(extensions, (extension_count + 1) * sizeof *extensions);
    extensions[extension_count] = strdup(dot);
    return extension_count++;
}

int SHGetFileInfo(const char *path, int attributes, SHFILEINFO *info, int size, int flags)
{
    (void)attributes;
    (void)size;
    if (flags & SHGFI_ICON) {
        info->hIcon = ICON_HANDLE;
        info->iIcon = extension_index(path ? path : "");
    }
    /* Nonzero: success, and with SHGFI_SYSICONINDEX the handle of the system image list. */
    return 1;
}
