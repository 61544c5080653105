/* Stand-in for kernel32.dll's GetShortPathNameW (Windows 8.3 short names): a Linux path has no
   short form, so the long path is given back as it is. Mono passes both strings here as UTF-8.
   Returns the length copied, or the size needed when the buffer is too small, as Windows does. */
#include <stdint.h>
#include <string.h>

uint32_t GetShortPathNameW(const char *longpath, char *shortpath, uint32_t size)
{
    uint32_t n = strlen(longpath);
    if (n + 1 > size) return n + 1;
    memcpy(shortpath, longpath, n + 1);
    return n;
}
