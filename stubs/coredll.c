/* Stand-in for coredll, the Windows CE system library of the device, which is not here.
 * It holds only the calls the Listview library makes, so that the list runs under Mono:
 * GetWindowLong/SetWindowLong keep a window's values, SHGetFileInfo hands out a blank
 * placeholder icon made by libgdiplus (under Mono an icon handle is a libgdiplus bitmap), and
 * DestroyIcon frees it. */
#include <dlfcn.h>
#include <stdint.h>
#include <string.h>

#define SHGFI_SMALLICON 0x1
#define PIXEL_FORMAT_32BPP_ARGB 0x26200A

typedef struct { void *hwnd; int index; int value; } window_long;
static window_long longs[256];
static int long_count;

static window_long *find_long(void *hwnd, int index, int add)
{
    for (int i = 0; i < long_count; i++)
        if (longs[i].hwnd == hwnd && longs[i].index == index)
            return &longs[i];
    if (!add || long_count == 256)
        return 0;
    longs[long_count] = (window_long){ hwnd, index, 0 };
    return &longs[long_count++];
}

int GetWindowLong(void *hwnd, int index)
{
    window_long *l = find_long(hwnd, index, 0);
    return l ? l->value : 0;
}

int SetWindowLong(void *hwnd, int index, int value)
{
    window_long *l = find_long(hwnd, index, 1);
    if (!l)
        return 0;
    int old = l->value;
    l->value = value;
    return old;
}

typedef struct {
    void *hIcon;
    intptr_t iIcon;
    uint32_t dwAttributes;
    char szDisplayName[260];
    char szTypeName[80];
} SHFILEINFO;

static void *gdiplus_function(const char *name)
{
    void *gdiplus = dlopen("libgdiplus.so", RTLD_LAZY);
    if (!gdiplus)
        gdiplus = dlopen("libgdiplus.so.0", RTLD_LAZY);
    return gdiplus ? dlsym(gdiplus, name) : 0;
}

intptr_t SHGetFileInfo(const char *path, uint32_t attributes, SHFILEINFO *info, uint32_t size, uint32_t flags)
{
    typedef int (*create_bitmap)(int, int, int, int, unsigned char *, void **);
    create_bitmap create = (create_bitmap)gdiplus_function("GdipCreateBitmapFromScan0");
    int side = (flags & SHGFI_SMALLICON) ? 16 : 32;
    memset(info, 0, size < sizeof(SHFILEINFO) ? size : sizeof(SHFILEINFO));
    if (!create || create(side, side, 0, PIXEL_FORMAT_32BPP_ARGB, 0, &info->hIcon) != 0)
        return 0;
    return 1;
}

int DestroyIcon(void *icon)
{
    typedef int (*dispose_image)(void *);
    dispose_image dispose = (dispose_image)gdiplus_function("GdipDisposeImage");
    return dispose && dispose(icon) == 0;
}
