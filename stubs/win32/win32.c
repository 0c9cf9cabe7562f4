/* Stand-in for the Windows API that the site calls (kernel32.dll and gdi32.dll), which this
   machine can't have: GetVersionEx, GetNativeSystemInfo, WideCharToMultiByte (UTF-8) and
   DeleteObject. It reports a 64-bit Windows 7 workstation. */
#include <stdint.h>
#include <string.h>
#include <unistd.h>

typedef struct {
    uint32_t size, major, minor, build, platform;
    char csdVersion[128];
    uint16_t servicePackMajor, servicePackMinor, suiteMask;
    uint8_t productType, reserved;
} OsVersionInfoEx;

typedef struct {
    uint16_t processorArchitecture, reserved;
    uint32_t pageSize;
    void *minimumApplicationAddress, *maximumApplicationAddress;
    uintptr_t activeProcessorMask;
    uint32_t numberOfProcessors, processorType, allocationGranularity;
    uint16_t processorLevel, processorRevision;
} SystemInfo;

int GdipDisposeImage(void *image);

int GetVersionEx(OsVersionInfoEx *info)
{
    info->major = 6;
    info->minor = 1;
    info->build = 7601;
    info->platform = 2;
    memset(info->csdVersion, 0, sizeof info->csdVersion);
    if (info->size >= sizeof(OsVersionInfoEx))
        info->productType = 1;
    return 1;
}

void GetNativeSystemInfo(SystemInfo *info)
{
    memset(info, 0, sizeof *info);
    info->processorArchitecture = 9;
    info->pageSize = (uint32_t)sysconf(_SC_PAGESIZE);
    info->numberOfProcessors = (uint32_t)sysconf(_SC_NPROCESSORS_ONLN);
    info->allocationGranularity = 65536;
}

/* UTF-16 to UTF-8. With no output buffer it returns the size needed; a count of -1 means the
   input ends at its terminating zero, which is converted too. */
int WideCharToMultiByte(uint32_t codePage, uint32_t flags, const uint16_t *wide, int count,
                        char *out, int outSize, void *defaultChar, void *usedDefault)
{
    int length = 0, i;
    if (count < 0)
        for (count = 1; wide[count - 1]; count++) {}
    for (i = 0; i < count; i++) {
        uint32_t c = wide[i];
        unsigned char bytes[4];
        int n;
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < count && wide[i + 1] >= 0xDC00 && wide[i + 1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (wide[++i] - 0xDC00);
        if (c < 0x80) { bytes[0] = c; n = 1; }
        else if (c < 0x800) { bytes[0] = 0xC0 | c >> 6; bytes[1] = 0x80 | (c & 0x3F); n = 2; }
        else if (c < 0x10000) { bytes[0] = 0xE0 | c >> 12; bytes[1] = 0x80 | (c >> 6 & 0x3F); bytes[2] = 0x80 | (c & 0x3F); n = 3; }
        else { bytes[0] = 0xF0 | c >> 18; bytes[1] = 0x80 | (c >> 12 & 0x3F); bytes[2] = 0x80 | (c >> 6 & 0x3F); bytes[3] = 0x80 | (c & 0x3F); n = 4; }
        if (out && outSize) {
            if (length + n > outSize)
                return 0;
            memcpy(out + length, bytes, n);
        }
        length += n;
    }
    return length;
}

/* The only objects handed out here are the label program's preview bitmaps. */
int DeleteObject(void *object)
{
    return GdipDisposeImage(object) == 0;
}
