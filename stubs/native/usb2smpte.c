/*
 * Stand-in for usb2smpte.dll, the library of the USB SMPTE timecode interface that
 * FennoZa/src/SMPTE.vb talks to (<DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_...")>).
 * Mono loads it as libusb2smpte.so.
 *
 * One interface is present, device number 0. Its generator and its reader are looped:
 * the time set with usb2smpte_set is the time usb2smpte_get gives, and it runs on with the
 * clock (monotonic) at the frame rate of the configuration (24, 25 or 30 frames a second;
 * 25 when receiving or idle), wrapping at 24 hours. Before any set the time stands at 0.
 * The configuration and the transmit level are kept.
 *
 * The timecode word is 10 bytes, one BCD digit per byte, units before tens, frames first:
 * ff1 ff10 ss1 ss10 mm1 mm10 hh1 hh10, then two more bytes kept as they were set.
 * Status from usb2smpte_get: 0 idle, 1 transmitting, 2 receiving.
 *
 * VB signatures (Boolean return = 4-byte BOOL; IntPtr = intptr_t; ByRef = pointer):
 *   open(ByVal nr As UShort, ByRef handle As IntPtr) As Boolean
 *   close / is_usb2smpte(ByVal handle As IntPtr) As Boolean
 *   set(ByVal handle, ByRef smpteword As Byte) / get(ByVal handle, ByRef smpteword As Byte, ByRef status As Byte)
 *   cfg_set(ByVal handle, ByVal cfg As Byte) / cfg_get(ByVal handle, ByRef cfg As Byte)
 *   txlevel_set(ByVal handle, ByVal cfg As Single)
 * Only the functions the VB code calls are here.
 */
#include <stdint.h>
#include <time.h>
#include <pthread.h>

#define DEV_HANDLE ((intptr_t)1)     /* handle of device 0 */

enum { CFG_RX = 0, CFG_TX24 = 24, CFG_TX25 = 25, CFG_TX2997ND = 29, CFG_TX30 = 30,
       CFG_TX2997D = 151, CFG_IDLE = 255 };

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static uint8_t cfg = CFG_RX;
static float txlevel = 0.5f;
static double base_seconds = 0;       /* time set, in seconds */
static double base_clock = 0;         /* clock when it was set */
static int running = 0;               /* a time has been set */
static uint8_t tail[2] = { 252, 191 };

static double now_seconds(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return ts.tv_sec + ts.tv_nsec / 1e9;
}

static int fps_of(uint8_t c)
{
    switch (c) {
    case CFG_TX24: return 24;
    case CFG_TX2997ND: case CFG_TX2997D: case CFG_TX30: return 30;
    default: return 25;
    }
}

static int valid(intptr_t h) { return h == DEV_HANDLE; }

int32_t usb2smpte_open(uint16_t nr, intptr_t *handle)
{
    if (nr != 0) {
        if (handle) *handle = 0;
        return 0;
    }
    if (handle) *handle = DEV_HANDLE;
    return 1;
}

int32_t usb2smpte_close(intptr_t handle) { return valid(handle); }

int32_t usb2smpte_is_usb2smpte(intptr_t handle) { return valid(handle); }

int32_t usb2smpte_cfg_set(intptr_t handle, uint8_t c)
{
    if (!valid(handle)) return 0;
    pthread_mutex_lock(&lock);
    cfg = c;
    pthread_mutex_unlock(&lock);
    return 1;
}

int32_t usb2smpte_cfg_get(intptr_t handle, uint8_t *c)
{
    if (!valid(handle) || !c) return 0;
    pthread_mutex_lock(&lock);
    *c = cfg;
    pthread_mutex_unlock(&lock);
    return 1;
}

int32_t usb2smpte_txlevel_set(intptr_t handle, float level)
{
    if (!valid(handle)) return 0;
    pthread_mutex_lock(&lock);
    txlevel = level;
    pthread_mutex_unlock(&lock);
    return 1;
}

int32_t usb2smpte_set(intptr_t handle, uint8_t *w)
{
    if (!valid(handle) || !w) return 0;
    int ff = (w[1] & 3) * 10 + (w[0] & 15);
    int ss = (w[3] & 7) * 10 + (w[2] & 15);
    int mm = (w[5] & 7) * 10 + (w[4] & 15);
    int hh = (w[7] & 3) * 10 + (w[6] & 15);
    pthread_mutex_lock(&lock);
    base_seconds = hh * 3600.0 + mm * 60.0 + ss + (double)ff / fps_of(cfg);
    base_clock = now_seconds();
    running = 1;
    tail[0] = w[8];
    tail[1] = w[9];
    pthread_mutex_unlock(&lock);
    return 1;
}

int32_t usb2smpte_get(intptr_t handle, uint8_t *w, uint8_t *status)
{
    if (!valid(handle) || !w) return 0;
    pthread_mutex_lock(&lock);
    int fps = fps_of(cfg);
    double t = running ? base_seconds + (now_seconds() - base_clock) : 0.0;
    uint8_t c = cfg;
    uint8_t t8 = tail[0], t9 = tail[1];
    pthread_mutex_unlock(&lock);

    /* whole frames since 00:00:00:00, wrapped at 24 hours */
    long long frames = t > 0 ? (long long)(t * fps + 1e-6) : 0;
    frames %= 86400LL * fps;
    int ff = (int)(frames % fps);
    long long secs = frames / fps;
    int ss = (int)(secs % 60), mm = (int)(secs / 60 % 60), hh = (int)(secs / 3600 % 24);
    w[0] = ff % 10; w[1] = ff / 10;
    w[2] = ss % 10; w[3] = ss / 10;
    w[4] = mm % 10; w[5] = mm / 10;
    w[6] = hh % 10; w[7] = hh / 10;
    w[8] = t8; w[9] = t9;
    if (status)
        *status = c == CFG_IDLE ? 0 : (c == CFG_RX ? 2 : 1);
    return 1;
}
