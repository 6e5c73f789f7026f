/*
 * Stand-in for the MIDI part of winmm.dll (Windows multimedia) that
 * FennoZa/src/MIDIControl/midi.vb calls (Declare ... Lib "winmm.dll").
 * Mono loads it as libwinmm.so.
 *
 * One MIDI output and one MIDI input, looped: a short message sent with midiOutShortMsg on
 * an open output comes back on every open, started MIDI input through the callback the input
 * was opened with (CALLBACK_FUNCTION): callback(hMidiIn, MIM_DATA, dwInstance, message,
 * milliseconds since midiInStart). It is called directly, on the sending thread, before
 * midiOutShortMsg returns. Only data messages are delivered (no MIM_OPEN / MIM_CLOSE).
 *
 * Device ids: 0 or -1 (the mapper). Handles are small nonzero integers (VB keeps them in an
 * Integer). Results: 0 = MMSYSERR_NOERROR, 2 = MMSYSERR_BADDEVICEID, 5 = MMSYSERR_INVALHANDLE.
 *
 * VB signatures (Integer = int32; ByRef = pointer; Declare Auto strings are 1-byte UTF-8
 * under Mono on Linux, so the caps structures carry char Label[32]):
 *   midiOutGetNumDevs() / midiInGetNumDevs() As Integer
 *   midiOutGetDevCaps(ByVal DevNum, ByRef DevCaps As MIDIOUTCAPS, ByVal SizeOfStruc) As Integer
 *   midiInGetDevCaps(ByVal DevNum, ByRef DevCaps As MIDIINCAPS, ByVal SizeOfStruct) As Integer
 *   midiOutOpen(ByRef hDev, ByVal devID, ByVal cbfunc, ByVal cbdata, ByVal cboptions) As Integer
 *   midiOutClose(ByVal hdev)  (Sub)
 *   midiOutShortMsg(ByVal hdev, ByVal msg) As Integer
 *   midiInOpen(ByRef lphMidiIn, ByVal uDeviceID, ByVal dwCallback As MidiIn_Callback,
 *              ByVal dwInstance, ByVal dwFlags) As Integer
 *   midiInStart(ByVal hMidiIn) / midiInClose(ByVal hMidiIn) As Integer
 *   MidiIn_Callback(hMidiIn As Integer, wMsg As UInteger, dwInstance, dwParam1, dwParam2 As Integer) As Integer
 */
#include <stdint.h>
#include <string.h>
#include <time.h>
#include <pthread.h>

#define MMSYSERR_NOERROR      0
#define MMSYSERR_BADDEVICEID  2
#define MMSYSERR_INVALHANDLE  5
#define MMSYSERR_NOMEM        7
#define MIM_DATA              0x3C3
#define MAX_PORTS             16
#define OUT_BASE              0x100
#define IN_BASE               0x200
#define DEVICE_LABEL          "MIDI Loopback (stand-in)"

typedef int32_t (*midi_in_cb)(int32_t hMidiIn, uint32_t wMsg, int32_t dwInstance,
                              int32_t dwParam1, int32_t dwParam2);

#pragma pack(push, 4)
typedef struct {
    int16_t ManufacturerID, ProductID;
    int32_t DriverVersion;
    char    Label[32];
    int16_t Technology, Voices, Notes, ChannelMask;
    int32_t Support;
} MIDIOUTCAPS;

typedef struct {
    int16_t ManufacturerID, ProductID;
    int32_t DriverVersion;
    char    Label[32];
    int32_t Support;
} MIDIINCAPS;
#pragma pack(pop)

struct in_port { int open, started; midi_in_cb cb; int32_t instance; double start; };

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static int out_open[MAX_PORTS];
static struct in_port in_ports[MAX_PORTS];

static double now_ms(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return ts.tv_sec * 1000.0 + ts.tv_nsec / 1e6;
}

static int device_ok(int32_t id) { return id == 0 || id == -1; }

int32_t midiOutGetNumDevs(void) { return 1; }
int32_t midiInGetNumDevs(void) { return 1; }

int32_t midiOutGetDevCaps(int32_t dev, MIDIOUTCAPS *caps, int32_t size)
{
    MIDIOUTCAPS c;
    if (!device_ok(dev)) return MMSYSERR_BADDEVICEID;
    if (!caps || size <= 0) return MMSYSERR_NOERROR;
    memset(&c, 0, sizeof c);
    c.DriverVersion = 0x0100;
    strncpy(c.Label, DEVICE_LABEL, sizeof c.Label - 1);
    c.Technology = 1;               /* MOD_MIDIPORT */
    c.ChannelMask = (int16_t)0xFFFF;
    memcpy(caps, &c, (size_t)size < sizeof c ? (size_t)size : sizeof c);
    return MMSYSERR_NOERROR;
}

int32_t midiInGetDevCaps(int32_t dev, MIDIINCAPS *caps, int32_t size)
{
    MIDIINCAPS c;
    if (!device_ok(dev)) return MMSYSERR_BADDEVICEID;
    if (!caps || size <= 0) return MMSYSERR_NOERROR;
    memset(&c, 0, sizeof c);
    c.DriverVersion = 0x0100;
    strncpy(c.Label, DEVICE_LABEL, sizeof c.Label - 1);
    memcpy(caps, &c, (size_t)size < sizeof c ? (size_t)size : sizeof c);
    return MMSYSERR_NOERROR;
}

int32_t midiOutOpen(int32_t *hDev, int32_t devID, int32_t cbfunc, int32_t cbdata, int32_t options)
{
    (void)cbfunc; (void)cbdata; (void)options;
    if (hDev) *hDev = 0;
    if (!device_ok(devID)) return MMSYSERR_BADDEVICEID;
    pthread_mutex_lock(&lock);
    for (int i = 0; i < MAX_PORTS; i++) {
        if (!out_open[i]) {
            out_open[i] = 1;
            pthread_mutex_unlock(&lock);
            if (hDev) *hDev = OUT_BASE + i;
            return MMSYSERR_NOERROR;
        }
    }
    pthread_mutex_unlock(&lock);
    return MMSYSERR_NOMEM;
}

void midiOutClose(int32_t hdev)
{
    int i = hdev - OUT_BASE;
    if (i < 0 || i >= MAX_PORTS) return;
    pthread_mutex_lock(&lock);
    out_open[i] = 0;
    pthread_mutex_unlock(&lock);
}

int32_t midiOutShortMsg(int32_t hdev, int32_t msg)
{
    int i = hdev - OUT_BASE;
    struct { midi_in_cb cb; int32_t h, inst, ms; } targets[MAX_PORTS];
    int n = 0;
    pthread_mutex_lock(&lock);
    if (i < 0 || i >= MAX_PORTS || !out_open[i]) {
        pthread_mutex_unlock(&lock);
        return MMSYSERR_INVALHANDLE;
    }
    for (int k = 0; k < MAX_PORTS; k++) {
        if (in_ports[k].open && in_ports[k].started && in_ports[k].cb) {
            targets[n].cb = in_ports[k].cb;
            targets[n].h = IN_BASE + k;
            targets[n].inst = in_ports[k].instance;
            targets[n].ms = (int32_t)(now_ms() - in_ports[k].start);
            n++;
        }
    }
    pthread_mutex_unlock(&lock);
    /* called outside the lock, so a callback may send or close again */
    for (int k = 0; k < n; k++)
        targets[k].cb(targets[k].h, MIM_DATA, targets[k].inst, msg, targets[k].ms);
    return MMSYSERR_NOERROR;
}

int32_t midiInOpen(int32_t *lphMidiIn, int32_t devID, midi_in_cb cb, int32_t instance, int32_t flags)
{
    (void)flags;
    if (lphMidiIn) *lphMidiIn = 0;
    if (!device_ok(devID)) return MMSYSERR_BADDEVICEID;
    pthread_mutex_lock(&lock);
    for (int i = 0; i < MAX_PORTS; i++) {
        if (!in_ports[i].open) {
            in_ports[i].open = 1;
            in_ports[i].started = 0;
            in_ports[i].cb = cb;
            in_ports[i].instance = instance;
            in_ports[i].start = now_ms();
            pthread_mutex_unlock(&lock);
            if (lphMidiIn) *lphMidiIn = IN_BASE + i;
            return MMSYSERR_NOERROR;
        }
    }
    pthread_mutex_unlock(&lock);
    return MMSYSERR_NOMEM;
}

int32_t midiInStart(int32_t h)
{
    int i = h - IN_BASE;
    int32_t r = MMSYSERR_INVALHANDLE;
    pthread_mutex_lock(&lock);
    if (i >= 0 && i < MAX_PORTS && in_ports[i].open) {
        in_ports[i].started = 1;
        in_ports[i].start = now_ms();
        r = MMSYSERR_NOERROR;
    }
    pthread_mutex_unlock(&lock);
    return r;
}

int32_t midiInClose(int32_t h)
{
    int i = h - IN_BASE;
    int32_t r = MMSYSERR_INVALHANDLE;
    pthread_mutex_lock(&lock);
    if (i >= 0 && i < MAX_PORTS && in_ports[i].open) {
        memset(&in_ports[i], 0, sizeof in_ports[i]);
        r = MMSYSERR_NOERROR;
    }
    pthread_mutex_unlock(&lock);
    return r;
}
