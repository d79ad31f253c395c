/* Stand-in for bassenc.dll, the BASS encoding add-on (Windows only, not served), with the two
 * calls the project makes: BASS_Encode_StartACMFile writes what is read from a channel as a PCM
 * WAV file in the given format, and BASS_Encode_Stop closes that file. */
#include "bass_stub.h"
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef struct {
    uint16_t wFormatTag, nChannels;
    uint32_t nSamplesPerSec, nAvgBytesPerSec;
    uint16_t nBlockAlign, wBitsPerSample, cbSize;
} WAVEFORMATEX;

#define MAXENC 64
typedef struct {
    DWORD handle, channel;
    FILE *f;
    int in_float, out_bits;
    uint32_t data_bytes;
} encoder;

static encoder *g_enc[MAXENC];
static DWORD g_serial = 1;
static pthread_mutex_t g_lock = PTHREAD_MUTEX_INITIALIZER;

static void put32(unsigned char *p, uint32_t v) { p[0] = v; p[1] = v >> 8; p[2] = v >> 16; p[3] = v >> 24; }

static void finish(encoder *e)
{
    unsigned char b[4];
    put32(b, 36 + e->data_bytes);
    fseek(e->f, 4, SEEK_SET);
    fwrite(b, 1, 4, e->f);
    put32(b, e->data_bytes);
    fseek(e->f, 40, SEEK_SET);
    fwrite(b, 1, 4, e->f);
    fclose(e->f);
    g_enc[e->handle % MAXENC] = NULL;
    free(e);
}

/* Channel samples (16-bit or float) become the file's PCM samples. */
static void on_data(void *ctx, const void *data, DWORD length)
{
    encoder *e = ctx;
    pthread_mutex_lock(&g_lock);
    if (!data) { finish(e); pthread_mutex_unlock(&g_lock); return; }
    long count = length / (e->in_float ? 4 : 2);
    int ob = e->out_bits / 8;
    unsigned char *out = malloc((size_t)count * ob + 1);
    for (long i = 0; i < count; i++) {
        int32_t s32; /* the sample at 32 bits, then its top out_bits bits are written */
        if (e->in_float) {
            float v;
            memcpy(&v, (const char *)data + i * 4, 4);
            s32 = v >= 1.0f ? INT32_MAX : v <= -1.0f ? INT32_MIN : (int32_t)(v * 2147483648.0);
        } else {
            int16_t x;
            memcpy(&x, (const char *)data + i * 2, 2);
            s32 = (int32_t)((uint32_t)(uint16_t)x << 16);
        }
        int32_t v = s32 >> (32 - e->out_bits);
        if (ob == 1) v += 128;
        for (int k = 0; k < ob; k++) out[(size_t)i * ob + k] = (unsigned char)(v >> (8 * k));
    }
    fwrite(out, ob, count, e->f);
    e->data_bytes += (uint32_t)(count * ob);
    free(out);
    pthread_mutex_unlock(&g_lock);
}

BASSDEF DWORD BASS_Encode_StartACMFile(DWORD handle, const WAVEFORMATEX *form, DWORD flags, const char *file)
{
    BASS_CHANNELINFO ci;
    (void)flags;
    if (!BASS_ChannelGetInfo(handle, &ci)) { stub_set_error(BASS_ERROR_HANDLE); return 0; }
    if (!form || form->wFormatTag != 1 || form->nChannels != ci.chans || form->nSamplesPerSec != ci.freq ||
        (form->wBitsPerSample != 8 && form->wBitsPerSample != 16 && form->wBitsPerSample != 24 && form->wBitsPerSample != 32)) {
        stub_set_error(BASS_ERROR_NOTAVAIL);
        return 0;
    }
    /* A Windows path's "\" is a folder separator here too, never part of a new file's name. */
    FILE *f = NULL;
    if (file) {
        char *p = strdup(file);
        for (char *c = p; *c; c++) if (*c == '\\') *c = '/';
        f = fopen(p, "wb");
        free(p);
    }
    if (!f) { stub_set_error(BASS_ERROR_CREATE); return 0; }
    unsigned char h[44] = "RIFF\0\0\0\0WAVEfmt \20\0\0\0";
    int ba = form->nChannels * form->wBitsPerSample / 8;
    h[20] = 1;
    h[22] = (unsigned char)form->nChannels;
    put32(h + 24, form->nSamplesPerSec);
    put32(h + 28, form->nSamplesPerSec * ba);
    h[32] = (unsigned char)ba;
    h[34] = (unsigned char)form->wBitsPerSample;
    memcpy(h + 36, "data", 4);
    fwrite(h, 1, 44, f);

    pthread_mutex_lock(&g_lock);
    int slot = -1;
    for (int i = 1; i < MAXENC && slot < 0; i++) if (!g_enc[i]) slot = i;
    if (slot < 0) { pthread_mutex_unlock(&g_lock); fclose(f); stub_set_error(BASS_ERROR_NOCHAN); return 0; }
    encoder *e = calloc(1, sizeof *e);
    e->handle = (g_serial++ & 0xFFFFF) * MAXENC + slot;
    e->channel = handle;
    e->f = f;
    e->in_float = (ci.flags & BASS_SAMPLE_FLOAT) != 0;
    e->out_bits = form->wBitsPerSample;
    g_enc[slot] = e;
    pthread_mutex_unlock(&g_lock);
    if (!stub_channel_add_tap(handle, on_data, e)) {
        pthread_mutex_lock(&g_lock);
        finish(e);
        pthread_mutex_unlock(&g_lock);
        stub_set_error(BASS_ERROR_HANDLE);
        return 0;
    }
    stub_set_error(BASS_OK);
    return e->handle;
}

/* Takes an encoder handle, or a channel handle to stop all of that channel's encoders. */
BASSDEF BOOL BASS_Encode_Stop(DWORD handle)
{
    DWORD found[MAXENC], chans[MAXENC];
    void *ctx[MAXENC];
    int n = 0;
    pthread_mutex_lock(&g_lock);
    for (int i = 1; i < MAXENC; i++)
        if (g_enc[i] && (g_enc[i]->handle == handle || g_enc[i]->channel == handle))
            found[n] = g_enc[i]->handle, chans[n] = g_enc[i]->channel, ctx[n++] = g_enc[i];
    pthread_mutex_unlock(&g_lock);
    for (int i = 0; i < n; i++) {
        stub_channel_remove_tap(chans[i], ctx[i]);
        pthread_mutex_lock(&g_lock);
        encoder *e = g_enc[found[i] % MAXENC];
        if (e && e->handle == found[i]) finish(e);
        pthread_mutex_unlock(&g_lock);
    }
    stub_set_error(n ? BASS_OK : BASS_ERROR_HANDLE);
    return n > 0;
}
