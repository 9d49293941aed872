/* Plain stand-in for kernel32.dll, the Windows base library (not to be had here). Mono loads it as
 * libkernel32.so through the dllmap in FenbeTra.dll.config; only the function that FenbeTra's
 * declarations call. */
#include <string.h>

void RtlMoveMemory(void *dest, const void *src, size_t len)
{
    memmove(dest, src, len);
}
