/*
 * Stand-in for DPR.dll, the library of the DPR card (dual-ported RAM: 4 DMX lines, RDM wire,
 * console faders, buttons, LEDs, displays) that FennoZa/src/DPR_RDM.vb talks to through
 * <DllImport("DPR.dll")> OpenPort / WriteByte / ReadByte. Mono loads it as libDPR.so.
 *
 * The card is a plain 64 KiB byte memory: what is written at an address is read back there.
 * Besides that it behaves like a card with nothing plugged in but a loop cable per line:
 *  - DMX output line n (n = 0..3, bytes 1024*(n+1) .. +511) is also written to the DMX input
 *    of the same line (5120 + n*512 ..), as if each output were cabled to its input;
 *  - an RDM command started by writing the toggle byte at 512 + n*32 + 14 is answered at once
 *    in the line's read status byte (768 + n*32 + 14) with 0x40 + toggle: no answer on the wire.
 * Addresses outside the memory are ignored on write and read as 0.
 * VB: Integer = int32, Byte = uint8; DllImport's default (cdecl) convention.
 */
#include <stdint.h>
#include <pthread.h>

#define DPR_SIZE 65536

static uint8_t mem[DPR_SIZE];
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

/* OpenPort() As Integer: 0 = card opened. */
int32_t OpenPort(void) { return 0; }

/* WriteByte(ByVal Address As Integer, ByVal Value As Byte) As Integer */
int32_t WriteByte(int32_t address, uint8_t value)
{
    if (address < 0 || address >= DPR_SIZE)
        return -1;
    pthread_mutex_lock(&lock);
    mem[address] = value;
    /* DMX output line -> DMX input of the same line */
    if (address >= 1024 && address < 5120 && (address % 1024) < 512) {
        int line = address / 1024 - 1;
        mem[5120 + line * 512 + address % 1024] = value;
    }
    /* RDM: command toggle written -> "no answer" reported for that toggle */
    if (address >= 512 && address < 512 + 4 * 32 && (address - 512) % 32 == 14) {
        int line = (address - 512) / 32;
        mem[768 + line * 32 + 14] = (uint8_t)(0x40 + value);
    }
    pthread_mutex_unlock(&lock);
    return 0;
}

/* ReadByte(ByVal Address As Integer) As Byte */
uint8_t ReadByte(int32_t address)
{
    uint8_t v;
    if (address < 0 || address >= DPR_SIZE)
        return 0;
    pthread_mutex_lock(&lock);
    v = mem[address];
    pthread_mutex_unlock(&lock);
    return v;
}
