/*
 * Stand-in for the one kernel32.dll function FennoZa calls: RtlMoveMemory, declared in
 * MTXDongle.vb as CopyMemByteToLong / CopyMemLongToByte (Declare Sub ... Lib "kernel32"
 * Alias "RtlMoveMemory"). MTXDongle's cipher helpers (reached from InitDongle) use it to move
 * the 4 bytes of an Integer to and from a Byte array. On Linux there is no kernel32;
 * Mono loads this as libkernel32.so from the assembly's folder.
 *
 * VB: (ByRef Destination, ByRef Source, ByVal Length As Integer) -> two pointers and an int32.
 */
#include <stdint.h>
#include <string.h>

void RtlMoveMemory(void *destination, const void *source, int32_t length)
{
    if (length > 0)
        memmove(destination, source, (size_t)length);
}
