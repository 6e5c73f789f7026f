/*
 * Stand-in for synchroLocal.dll, the bridge to the 3D visualiser program that
 * FennoZa/src/TSyncronizer.vb (text commands) and TTransformer.vb (the per-UID 3D buffer)
 * call through <DllImport("synchroLocal.dll")>. Mono loads it as libsynchroLocal.so.
 *
 * There is no visualiser here; the bridge is looped: a command sent with SendV3DCommandEx is
 * the next pad command GetFirstPadCommandEx gives (first in, first out; at most 10000 kept,
 * the oldest dropped beyond that). GetFirstPadCommandEx returns False when none is waiting.
 * SetBuffer keeps a copy of the last 65537-byte buffer handed over.
 *
 * Strings are BSTRs (MarshalAs(UnmanagedType.BStr)). Mono on Linux lays a BSTR out as on
 * Windows: the pointer is to UTF-16 characters, preceded by a 4-byte length in bytes, and it
 * frees the block with free() from 4 bytes before the pointer; so returned strings are
 * allocated that way with malloc.
 *
 * VB signatures (Boolean return = 4-byte BOOL):
 *   SendV3DCommandEx(<In, MarshalAs(BStr)> ByVal cmd As String) As Boolean
 *   GetFirstPadCommandEx(<Out, MarshalAs(BStr)> ByRef cmd As String) As Boolean
 *   SetBuffer(ByVal buffer() As Byte) As Boolean     (TTransformer, ExactSpelling, Ansi)
 * Only the functions the VB code calls are here.
 */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <pthread.h>

#define MAX_COMMANDS 10000
#define BUFFER_SIZE  65537

struct cmd { struct cmd *next; uint32_t bytes; uint16_t text[]; };

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static struct cmd *head, *tail;
static int count;
static uint8_t last_buffer[BUFFER_SIZE];

int32_t SendV3DCommandEx(const uint16_t *bstr)
{
    uint32_t bytes = bstr ? ((const uint32_t *)bstr)[-1] : 0;
    struct cmd *c = malloc(sizeof *c + bytes);
    if (!c) return 0;
    c->next = NULL;
    c->bytes = bytes;
    if (bytes) memcpy(c->text, bstr, bytes);
    pthread_mutex_lock(&lock);
    if (tail) tail->next = c; else head = c;
    tail = c;
    if (++count > MAX_COMMANDS) {
        struct cmd *old = head;
        head = old->next;
        count--;
        free(old);
    }
    pthread_mutex_unlock(&lock);
    return 1;
}

int32_t GetFirstPadCommandEx(uint16_t **out)
{
    struct cmd *c;
    if (out) *out = NULL;
    pthread_mutex_lock(&lock);
    c = head;
    if (c) {
        head = c->next;
        if (!head) tail = NULL;
        count--;
    }
    pthread_mutex_unlock(&lock);
    if (!c) return 0;
    if (out) {
        /* BSTR: byte length, UTF-16 text, a 2-byte terminator */
        uint8_t *block = malloc(4 + c->bytes + 2);
        if (!block) { free(c); return 0; }
        memcpy(block, &c->bytes, 4);
        memcpy(block + 4, c->text, c->bytes);
        block[4 + c->bytes] = 0;
        block[5 + c->bytes] = 0;
        *out = (uint16_t *)(block + 4);
    }
    free(c);
    return 1;
}

int32_t SetBuffer(const uint8_t *buffer)
{
    if (!buffer) return 0;
    pthread_mutex_lock(&lock);
    memcpy(last_buffer, buffer, BUFFER_SIZE);
    pthread_mutex_unlock(&lock);
    return 1;
}
