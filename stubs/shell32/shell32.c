/* Stand-in for the Windows shell32.dll function the IED Configurator's About box calls,
   SHGetFileInfoA with SHGFI_ICON: the file's icon, handed back as the icon handle Mono's
   System.Drawing takes (Icon.FromHandle), that is a libgdiplus bitmap. A Windows program's icon
   is read from its own icon resources (RT_GROUP_ICON/RT_ICON); a file with none gets the icon of
   its type from the desktop's icon theme, as the shell gives a type's icon. */
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define SHGFI_ICON 0x100
#define SHGFI_SMALLICON 0x1

typedef struct
{
    void *hIcon;
    int iIcon;
    unsigned int dwAttributes;
    char szDisplayName[260];
    char szTypeName[80];
} SHFILEINFOA;

static uint16_t u16(const unsigned char *p) { return (uint16_t)(p[0] | p[1] << 8); }
static uint32_t u32(const unsigned char *p) { return (uint32_t)u16(p) | (uint32_t)u16(p + 2) << 16; }

/* The whole file in memory; NULL when it can't be read. */
static unsigned char *read_file(const char *path, long *size)
{
    FILE *f = fopen(path, "rb");
    unsigned char *data = NULL;
    if (f == NULL)
        return NULL;
    if (fseek(f, 0, SEEK_END) == 0 && (*size = ftell(f)) > 0 && fseek(f, 0, SEEK_SET) == 0)
    {
        data = malloc(*size);
        if (data != NULL && fread(data, 1, *size, f) != (size_t)*size)
        {
            free(data);
            data = NULL;
        }
    }
    fclose(f);
    return data;
}

/* A portable executable's resources: where its resource section starts and how virtual
   addresses map to file offsets. */
typedef struct
{
    const unsigned char *data;
    long size;
    const unsigned char *sections;
    int section_count;
    uint32_t root;
} pe_t;

static long rva_to_offset(const pe_t *pe, uint32_t rva)
{
    for (int i = 0; i < pe->section_count; i++)
    {
        const unsigned char *s = pe->sections + 40 * i;
        uint32_t va = u32(s + 12), length = u32(s + 8) > u32(s + 16) ? u32(s + 8) : u32(s + 16);
        if (rva >= va && rva < va + length)
            return (long)(rva - va + u32(s + 20));
    }
    return -1;
}

static int pe_open(pe_t *pe, const unsigned char *data, long size)
{
    if (size < 64 || data[0] != 'M' || data[1] != 'Z')
        return 0;
    long nt = u32(data + 0x3C);
    if (nt + 24 > size || memcmp(data + nt, "PE\0\0", 4) != 0)
        return 0;
    const unsigned char *file_header = data + nt + 4, *optional = file_header + 20;
    int directories = u16(optional) == 0x20B ? 112 : 96;
    pe->data = data;
    pe->size = size;
    pe->section_count = u16(file_header + 2);
    pe->sections = optional + u16(file_header + 16);
    if (pe->sections + 40 * pe->section_count > data + size || optional + directories + 24 > data + size)
        return 0;
    long root = rva_to_offset(pe, u32(optional + directories + 16));
    if (root < 0 || root + 16 > size)
        return 0;
    pe->root = (uint32_t)root;
    return 1;
}

/* The entry of a resource directory (at its offset from the resource root) with the id, or the
   first entry for id -1; the entry's offset word, or 0. */
static uint32_t pe_entry(const pe_t *pe, uint32_t directory, long id)
{
    const unsigned char *dir = pe->data + pe->root + directory;
    int count = u16(dir + 12) + u16(dir + 14);
    if (pe->root + directory + 16 + 8 * (long)count > pe->size)
        return 0;
    for (int i = 0; i < count; i++)
    {
        const unsigned char *entry = dir + 16 + 8 * i;
        if (id < 0 || (!(u32(entry) & 0x80000000u) && u32(entry) == (uint32_t)id))
            return u32(entry + 4);
    }
    return 0;
}

/* The data of the resource of the type and id (-1: the first), in its first language. */
static const unsigned char *pe_resource(const pe_t *pe, int type, long id, uint32_t *length)
{
    uint32_t names = pe_entry(pe, 0, type);
    if (!(names & 0x80000000u))
        return NULL;
    uint32_t languages = pe_entry(pe, names & 0x7FFFFFFFu, id);
    if (!(languages & 0x80000000u))
        return NULL;
    uint32_t leaf = pe_entry(pe, languages & 0x7FFFFFFFu, -1);
    if (leaf == 0 || (leaf & 0x80000000u) || pe->root + leaf + 8 > pe->size)
        return NULL;
    const unsigned char *data_entry = pe->data + pe->root + leaf;
    long offset = rva_to_offset(pe, u32(data_entry));
    *length = u32(data_entry + 4);
    if (offset < 0 || offset + *length > pe->size)
        return NULL;
    return pe->data + offset;
}

/* Writes the program's icon image nearest the size (the deepest colour of that size) as an .ico
   file; 1 when it has one. */
static int write_program_icon(const unsigned char *data, long size, int wanted, const char *ico)
{
    pe_t pe;
    uint32_t group_length, image_length;
    if (!pe_open(&pe, data, size))
        return 0;
    const unsigned char *group = pe_resource(&pe, 14, -1, &group_length);
    if (group == NULL || group_length < 6)
        return 0;
    const unsigned char *best = NULL;
    for (int i = 0; i < u16(group + 4) && 6 + 14 * (i + 1) <= (int)group_length; i++)
    {
        const unsigned char *e = group + 6 + 14 * i;
        int width = e[0] ? e[0] : 256, best_width = best == NULL ? 0 : (best[0] ? best[0] : 256);
        if (best == NULL || abs(width - wanted) < abs(best_width - wanted)
            || (width == best_width && u16(e + 6) > u16(best + 6)))
            best = e;
    }
    if (best == NULL)
        return 0;
    const unsigned char *image = pe_resource(&pe, 3, u16(best + 12), &image_length);
    if (image == NULL)
        return 0;
    unsigned char header[22] = {0, 0, 1, 0, 1, 0};
    memcpy(header + 6, best, 8);
    header[14] = image_length & 0xFF;
    header[15] = image_length >> 8 & 0xFF;
    header[16] = image_length >> 16 & 0xFF;
    header[17] = image_length >> 24;
    header[18] = 22;
    FILE *f = fopen(ico, "wb");
    if (f == NULL)
        return 0;
    int written = fwrite(header, 1, 22, f) == 22 && fwrite(image, 1, image_length, f) == image_length;
    return fclose(f) == 0 && written;
}

/* The image file as a libgdiplus bitmap handed out as an icon handle; NULL when it can't. */
static void *load_icon(const char *path)
{
    void *gdiplus = dlopen("libgdiplus.so.0", RTLD_LAZY);
    if (gdiplus == NULL)
        return NULL;
    int (*create_bitmap)(const uint16_t *, void **) = (int (*)(const uint16_t *, void **))dlsym(gdiplus, "GdipCreateBitmapFromFile");
    int (*create_icon)(void *, void **) = (int (*)(void *, void **))dlsym(gdiplus, "GdipCreateHICONFromBitmap");
    int (*dispose)(void *) = (int (*)(void *))dlsym(gdiplus, "GdipDisposeImage");
    uint16_t wide[512];
    size_t n = 0;
    void *bitmap = NULL, *icon = NULL;
    /* GDI+ takes UTF-16 file names; the paths here (a temporary file, the icon theme's) are ASCII */
    for (; path[n] != '\0' && n < 511; n++)
        wide[n] = (unsigned char)path[n];
    wide[n] = 0;
    if (create_bitmap == NULL || create_icon == NULL || dispose == NULL || create_bitmap(wide, &bitmap) != 0)
        return NULL;
    if (create_icon(bitmap, &icon) != 0)
        icon = NULL;
    dispose(bitmap);
    return icon;
}

/* The icon of a type from the desktop's icon theme at the size. */
static void *theme_icon(const char *name, int size)
{
    static const char *themes[] = {"Adwaita", "hicolor"};
    char path[512];
    for (size_t i = 0; i < sizeof themes / sizeof *themes; i++)
    {
        snprintf(path, sizeof path, "/usr/share/icons/%s/%dx%d/mimetypes/%s.png", themes[i], size, size, name);
        if (access(path, R_OK) == 0)
            return load_icon(path);
    }
    return NULL;
}

/* Only SHGFI_ICON (with SHGFI_SMALLICON for 16 pixels, else 32) is done: the caller asks for
   nothing else. Like Windows, a file that can't be read fails (0). */
unsigned long SHGetFileInfoA(const char *pszPath, unsigned int dwFileAttributes, SHFILEINFOA *psfi, unsigned int cbFileInfo, unsigned int uFlags)
{
    long size = 0;
    unsigned char *data;
    if (psfi == NULL || pszPath == NULL || !(uFlags & SHGFI_ICON) || (data = read_file(pszPath, &size)) == NULL)
        return 0;
    int wanted = (uFlags & SHGFI_SMALLICON) ? 16 : 32;
    char ico[] = "/tmp/shell32-iconXXXXXX";
    int fd = mkstemp(ico);
    void *icon = NULL;
    if (fd >= 0)
    {
        close(fd);
        if (write_program_icon(data, size, wanted, ico))
            icon = load_icon(ico);
        unlink(ico);
    }
    if (icon == NULL)
        icon = theme_icon(size >= 2 && data[0] == 'M' && data[1] == 'Z' ? "application-x-executable" : "text-x-generic", wanted);
    free(data);
    psfi->hIcon = icon;
    psfi->iIcon = 0;
    return icon != NULL;
}
