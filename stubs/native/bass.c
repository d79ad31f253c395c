/* Stand-in for bass.dll, the BASS audio library (Windows only, not served), with the calls that
 * the project's BassModule declares. File streams decode WAV by themselves, MP3 through
 * libmpg123 and OGG through libvorbisfile, to 16-bit or float (BASS_SAMPLE_FLOAT) samples.
 * Push streams are FIFOs. Device 0 is "No sound" and device 1, "Default", takes a playing
 * stream's data at real-time pace and plays it nowhere. The one record device delivers, at
 * real-time pace, the WAV file named by DRAVATIX_INPUT_WAV, else silence. */
#define _GNU_SOURCE
#include "bass_stub.h"
#include <errno.h>
#include <math.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>
#include <mpg123.h>
#include <vorbis/vorbisfile.h>

typedef struct { const char *name, *driver; DWORD flags; } BASS_DEVICEINFO;
typedef struct {
    DWORD flags, hwsize, hwfree, freesam, free3d, minrate, maxrate;
    BOOL eax;
    DWORD minbuf, dsver, latency, initflags, speakers, freq;
} BASS_INFO;
typedef struct { DWORD flags, formats, inputs; BOOL singlein; DWORD freq; } BASS_RECORDINFO;

#define BASS_DEVICE_ENABLED 1
#define BASS_DEVICE_DEFAULT 2
#define BASS_DEVICE_INIT 4
#define BASS_DEVICE_TYPE_SPEAKERS 0x02000000
#define BASS_DEVICE_TYPE_LINE 0x03000000
#define BASS_RECORD_PAUSE 0x8000
#define BASS_CTYPE_RECORD 2
#define BASS_CTYPE_STREAM 0x10000
#define BASS_CTYPE_STREAM_OGG 0x10002
#define BASS_CTYPE_STREAM_MP3 0x10005
#define BASS_CTYPE_STREAM_WAV_PCM 0x50001
#define BASS_CTYPE_STREAM_WAV_FLOAT 0x50003
#define BASS_CONFIG_BUFFER 0
#define BASS_CONFIG_UPDATEPERIOD 1
#define REC_BUFFER_SECS 2

/* ---- file decoding: every format is read as interleaved float frames ---- */
enum { DEC_WAV = 1, DEC_MP3, DEC_OGG };
typedef struct {
    int type, chans, bits, wfmt, block;
    long rate;
    int64_t frames, pos;
    FILE *f;
    long data_off;
    mpg123_handle *mh;
    OggVorbis_File vf;
} decoder;

static uint32_t le32(const unsigned char *p) { return p[0] | p[1] << 8 | p[2] << 16 | (uint32_t)p[3] << 24; }
static unsigned le16(const unsigned char *p) { return p[0] | p[1] << 8; }

static int wav_open(decoder *d, FILE *f)
{
    unsigned char h[40];
    long size = 0, off = 12;
    int have_fmt = 0;
    fseek(f, 0, SEEK_END);
    long flen = ftell(f);
    for (;;) {
        if (fseek(f, off, SEEK_SET) || fread(h, 1, 8, f) != 8) return BASS_ERROR_FILEFORM;
        uint32_t len = le32(h + 4);
        if (!memcmp(h, "fmt ", 4)) {
            if (len < 16 || fread(h, 1, len < 40 ? len : 40, f) < 16) return BASS_ERROR_FILEFORM;
            d->wfmt = le16(h);
            d->chans = le16(h + 2);
            d->rate = le32(h + 4);
            d->block = le16(h + 12);
            d->bits = le16(h + 14);
            if (d->wfmt == 0xFFFE && len >= 40) d->wfmt = le16(h + 24); /* extensible: sub-format */
            have_fmt = 1;
        } else if (!memcmp(h, "data", 4)) {
            d->data_off = off + 8;
            size = len;
            if (size > flen - d->data_off || size == 0) size = flen - d->data_off;
            break;
        }
        off += 8 + len + (len & 1);
    }
    if (!have_fmt || d->chans < 1 || d->block < 1 || d->rate < 1) return BASS_ERROR_FILEFORM;
    int ok = (d->wfmt == 1 && (d->bits == 8 || d->bits == 16 || d->bits == 24 || d->bits == 32)) ||
             (d->wfmt == 3 && (d->bits == 32 || d->bits == 64));
    if (!ok || d->block != d->chans * d->bits / 8) return BASS_ERROR_CODEC;
    d->frames = size / d->block;
    d->f = f;
    fseek(f, d->data_off, SEEK_SET);
    return 0;
}

static long wav_read(decoder *d, float *out, long n)
{
    if (n > d->frames - d->pos) n = (long)(d->frames - d->pos);
    unsigned char *raw = malloc((size_t)n * d->block + 1);
    n = (long)fread(raw, d->block, n, d->f);
    long count = n * d->chans;
    for (long i = 0; i < count; i++) {
        const unsigned char *p = raw + (size_t)i * (d->bits / 8);
        float v;
        if (d->wfmt == 3) {
            if (d->bits == 32) memcpy(&v, p, 4);
            else { double x; memcpy(&x, p, 8); v = (float)x; }
        } else switch (d->bits) {
            case 8: v = (p[0] - 128) / 128.0f; break;
            case 16: v = (int16_t)le16(p) / 32768.0f; break;
            case 24: v = ((int32_t)((uint32_t)p[0] << 8 | (uint32_t)p[1] << 16 | (uint32_t)p[2] << 24) >> 8) / 8388608.0f; break;
            default: v = (int32_t)le32(p) / 2147483648.0f;
        }
        out[i] = v;
    }
    free(raw);
    return n;
}

static int mp3_open(decoder *d, const char *path, int prescan)
{
    int err, chans, enc;
    long rate;
    const long *rates;
    size_t nrates;
    d->mh = mpg123_new(NULL, &err);
    if (!d->mh) return BASS_ERROR_UNKNOWN;
    mpg123_format_none(d->mh);
    mpg123_rates(&rates, &nrates);
    for (size_t i = 0; i < nrates; i++) mpg123_format(d->mh, rates[i], MPG123_MONO | MPG123_STEREO, MPG123_ENC_FLOAT_32);
    if (mpg123_open(d->mh, path) != MPG123_OK || (prescan && mpg123_scan(d->mh) != MPG123_OK) ||
        mpg123_getformat(d->mh, &rate, &chans, &enc) != MPG123_OK || mpg123_length(d->mh) <= 0) {
        mpg123_delete(d->mh);
        d->mh = NULL;
        return BASS_ERROR_FILEFORM;
    }
    d->rate = rate;
    d->chans = chans;
    d->frames = mpg123_length(d->mh);
    return 0;
}

static long mp3_read(decoder *d, float *out, long n)
{
    size_t want = (size_t)n * d->chans * sizeof(float), got = 0;
    while (got < want) {
        size_t done = 0;
        int r = mpg123_read(d->mh, (unsigned char *)out + got, want - got, &done);
        got += done;
        if (r != MPG123_OK && r != MPG123_NEW_FORMAT) break;
        if (r == MPG123_OK && done == 0) break;
    }
    return (long)(got / (d->chans * sizeof(float)));
}

static long ogg_read(decoder *d, float *out, long n)
{
    long got = 0;
    while (got < n) {
        float **pcm;
        int bs;
        long r = ov_read_float(&d->vf, &pcm, (int)(n - got), &bs);
        if (r == OV_HOLE) continue;
        if (r <= 0) break;
        for (long i = 0; i < r; i++)
            for (int c = 0; c < d->chans; c++) out[(got + i) * d->chans + c] = pcm[c][i];
        got += r;
    }
    return got;
}

char *stub_resolve_path(const char *path)
{
    if (!path) return NULL;
    char *p = strdup(path);
    if (access(p, F_OK) == 0) return p;
    for (char *c = p; *c; c++) if (*c == '\\') *c = '/';
    if (access(p, F_OK) == 0) return p;
    free(p);
    return NULL;
}

/* Returns 0 and fills d, or a BASS error code. With prescan an MP3 is read through once for its
 * exact length, else its length is estimated from its headers. */
static int dec_open(decoder *d, const char *path, int prescan)
{
    unsigned char h[12] = {0};
    memset(d, 0, sizeof *d);
    FILE *f = fopen(path, "rb");
    if (!f) return BASS_ERROR_FILEOPEN;
    size_t n = fread(h, 1, 12, f);
    if (n == 12 && !memcmp(h, "RIFF", 4) && !memcmp(h + 8, "WAVE", 4)) {
        d->type = DEC_WAV;
        int e = wav_open(d, f);
        if (e) fclose(f);
        return e;
    }
    fclose(f);
    if (n >= 4 && !memcmp(h, "OggS", 4)) {
        if (ov_fopen(path, &d->vf) != 0) return BASS_ERROR_FILEFORM;
        vorbis_info *vi = ov_info(&d->vf, -1);
        d->type = DEC_OGG;
        d->chans = vi->channels;
        d->rate = vi->rate;
        d->frames = ov_pcm_total(&d->vf, -1);
        return 0;
    }
    if ((n >= 3 && !memcmp(h, "ID3", 3)) || (n >= 2 && h[0] == 0xFF && (h[1] & 0xE0) == 0xE0)) {
        d->type = DEC_MP3;
        return mp3_open(d, path, prescan);
    }
    return BASS_ERROR_FILEFORM;
}

static long dec_read(decoder *d, float *out, long n)
{
    long r = d->type == DEC_WAV ? wav_read(d, out, n) : d->type == DEC_MP3 ? mp3_read(d, out, n) : ogg_read(d, out, n);
    d->pos += r;
    return r;
}

static int dec_seek(decoder *d, int64_t frame)
{
    int ok;
    if (d->type == DEC_WAV) ok = fseek(d->f, d->data_off + (long)(frame * d->block), SEEK_SET) == 0;
    else if (d->type == DEC_MP3) ok = mpg123_seek(d->mh, (off_t)frame, SEEK_SET) >= 0;
    else ok = ov_pcm_seek(&d->vf, frame) == 0;
    if (ok) d->pos = frame;
    return ok;
}

static void dec_close(decoder *d)
{
    if (d->type == DEC_WAV && d->f) fclose(d->f);
    if (d->type == DEC_MP3 && d->mh) { mpg123_close(d->mh); mpg123_delete(d->mh); }
    if (d->type == DEC_OGG) ov_clear(&d->vf);
    d->type = 0;
}

/* ---- channels ---- */
enum { CH_FILE = 1, CH_PUSH, CH_REC };
#define MAXCH 4096
#define MAXTAPS 4

typedef struct {
    DWORD handle;
    int kind, device;
    DWORD freq, chans, flags, ctype, origres;
    int bps; /* bytes per sample: 4 float, 2 for 16-bit */
    float attrib[16];
    char *filename;
    decoder dec;                      /* CH_FILE; also the source of CH_REC */
    unsigned char *fifo;              /* CH_PUSH with BASS_STREAM_DECODE */
    size_t fifo_len, fifo_cap;
    int ended;
    QWORD pushed, read;               /* bytes put / bytes taken out */
    double played;                    /* CH_PUSH on a device: bytes played so far */
    DWORD buffer_bytes;
    int playing, locked;
    double last;                      /* monotonic seconds of the last clock update */
    int has_src, src_eof;             /* CH_REC */
    double step, frac;
    float fa[8], fb[8], *blk;
    long blk_n, blk_i;
    int64_t rec_base, rec_read;
    stub_tap taps[MAXTAPS];
    void *tap_ctx[MAXTAPS];
} chan;

static pthread_mutex_t g_lock;
static pthread_once_t g_once = PTHREAD_ONCE_INIT;
static chan *g_ch[MAXCH];
static DWORD g_serial = 1;
static __thread int g_err;
static int g_out_init[2], g_cur_dev = -1, g_rec_init, g_cur_rec = -1;
static DWORD g_out_freq[2], g_out_flags[2];
static DWORD g_config[128] = {[BASS_CONFIG_BUFFER] = 500, [BASS_CONFIG_UPDATEPERIOD] = 10};

static void init_once(void)
{
    pthread_mutexattr_t a;
    pthread_mutexattr_init(&a);
    pthread_mutexattr_settype(&a, PTHREAD_MUTEX_RECURSIVE);
    pthread_mutex_init(&g_lock, &a);
    mpg123_init();
}
static void lock(void) { pthread_once(&g_once, init_once); pthread_mutex_lock(&g_lock); }
static void unlock(void) { pthread_mutex_unlock(&g_lock); }
void stub_set_error(int code) { g_err = code; }
#define FAIL(code, ret) do { g_err = (code); unlock(); return ret; } while (0)
#define OK(ret) do { g_err = BASS_OK; unlock(); return ret; } while (0)

static double now(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec + t.tv_nsec / 1e9;
}

static chan *get(DWORD h)
{
    chan *c = g_ch[h % MAXCH];
    return c && c->handle == h ? c : NULL;
}

static chan *new_chan(int kind, DWORD freq, DWORD chans, DWORD flags)
{
    for (int i = 1; i < MAXCH; i++) {
        if (g_ch[i]) continue;
        chan *c = calloc(1, sizeof *c);
        c->handle = (g_serial++ & 0xFFFFF) * MAXCH + i;
        c->kind = kind;
        c->freq = freq;
        c->chans = chans;
        c->flags = flags;
        c->bps = flags & BASS_SAMPLE_FLOAT ? 4 : 2;
        c->attrib[2] = 1.0f; /* BASS_ATTRIB_VOL */
        c->device = g_cur_dev;
        g_ch[i] = c;
        return c;
    }
    return NULL;
}

static void free_chan(chan *c)
{
    for (int i = 0; i < MAXTAPS; i++) if (c->taps[i]) c->taps[i](c->tap_ctx[i], NULL, 0);
    if (c->kind == CH_FILE || c->has_src) dec_close(&c->dec);
    g_ch[c->handle % MAXCH] = NULL;
    free(c->filename);
    free(c->fifo);
    free(c->blk);
    free(c);
}

int stub_channel_add_tap(DWORD h, stub_tap tap, void *ctx)
{
    lock();
    chan *c = get(h);
    for (int i = 0; c && i < MAXTAPS; i++)
        if (!c->taps[i]) { c->taps[i] = tap; c->tap_ctx[i] = ctx; unlock(); return 1; }
    unlock();
    return 0;
}

void stub_channel_remove_tap(DWORD h, void *ctx)
{
    lock();
    chan *c = get(h);
    for (int i = 0; c && i < MAXTAPS; i++) if (c->tap_ctx[i] == ctx) c->taps[i] = NULL, c->tap_ctx[i] = NULL;
    unlock();
}

/* Float samples to the channel's format (16-bit with clipping, or float). */
static void put_samples(const chan *c, const float *in, void *out, long count)
{
    if (c->bps == 4) { memcpy(out, in, count * sizeof(float)); return; }
    int16_t *o = out;
    for (long i = 0; i < count; i++) {
        float v = in[i] * 32768.0f;
        o[i] = v >= 32767.0f ? 32767 : v <= -32768.0f ? -32768 : (int16_t)lrintf(v);
    }
}

/* A playing stream on a device consumes its data in real time. */
static void play_update(chan *c)
{
    double t = now();
    if (c->playing && !c->locked) {
        c->played += (t - c->last) * c->freq * c->chans * c->bps;
        if (c->played > c->pushed) c->played = c->pushed;
    }
    if (!c->locked) c->last = t;
}

/* ---- recording: frames of the source file at the record rate, by linear interpolation ---- */
static int src_frame(chan *c, float *f)
{
    int sc = c->dec.chans;
    if (c->blk_i >= c->blk_n) {
        c->blk_n = c->src_eof ? 0 : dec_read(&c->dec, c->blk, 4096);
        c->blk_i = 0;
        if (c->blk_n <= 0) { c->src_eof = 1; memset(f, 0, sizeof(float) * 8); return 0; }
    }
    const float *s = c->blk + c->blk_i++ * sc;
    for (DWORD k = 0; k < c->chans && k < 8; k++)
        f[k] = sc == 1 ? s[0] : c->chans == 1 ? (s[0] + s[1]) / 2 : k < (DWORD)sc ? s[k] : 0;
    return 1;
}

static void rec_frames(chan *c, float *out, long n)
{
    for (long i = 0; i < n; i++) {
        if (!c->has_src) { if (out) memset(out + i * c->chans, 0, c->chans * sizeof(float)); continue; }
        for (DWORD k = 0; out && k < c->chans; k++) out[i * c->chans + k] = c->fa[k] + (c->fb[k] - c->fa[k]) * (float)c->frac;
        for (c->frac += c->step; c->frac >= 1.0; c->frac -= 1.0) {
            memcpy(c->fa, c->fb, sizeof c->fa);
            src_frame(c, c->fb);
        }
    }
}

/* Frames recorded and not yet read; the oldest are dropped past the record buffer's length. */
static int64_t rec_available(chan *c)
{
    int64_t produced = c->rec_base + (c->playing ? (int64_t)((now() - c->last) * c->freq) : 0);
    int64_t avail = produced - c->rec_read, cap = (int64_t)c->freq * REC_BUFFER_SECS;
    if (avail > cap) {
        rec_frames(c, NULL, (long)(avail - cap));
        c->rec_read += avail - cap;
        avail = cap;
    }
    return avail;
}

/* ---- devices ---- */
BASSDEF DWORD BASS_GetVersion(void) { return 0x02040000; }
BASSDEF DWORD BASS_ErrorGetCode(void) { return (DWORD)g_err; }

BASSDEF BOOL BASS_GetDeviceInfo(DWORD device, BASS_DEVICEINFO *info)
{
    lock();
    if (device > 1) FAIL(BASS_ERROR_DEVICE, 0);
    info->name = device ? "Default" : "No sound";
    info->driver = device ? "default" : NULL;
    info->flags = BASS_DEVICE_ENABLED | (device ? BASS_DEVICE_DEFAULT | BASS_DEVICE_TYPE_SPEAKERS : 0) |
                  (g_out_init[device] ? BASS_DEVICE_INIT : 0);
    OK(1);
}

BASSDEF BOOL BASS_Init(int device, DWORD freq, DWORD flags, void *win, void *clsid)
{
    (void)win; (void)clsid;
    lock();
    if (device == -1) device = 1;
    if (device < 0 || device > 1) FAIL(BASS_ERROR_DEVICE, 0);
    if (g_out_init[device]) FAIL(BASS_ERROR_ALREADY, 0);
    g_out_init[device] = 1;
    g_out_freq[device] = freq ? freq : 44100;
    g_out_flags[device] = flags;
    g_cur_dev = device;
    OK(1);
}

BASSDEF BOOL BASS_Free(void)
{
    lock();
    if (g_cur_dev < 0 || !g_out_init[g_cur_dev]) FAIL(BASS_ERROR_INIT, 0);
    for (int i = 0; i < MAXCH; i++)
        if (g_ch[i] && g_ch[i]->kind == CH_PUSH && !(g_ch[i]->flags & BASS_STREAM_DECODE) && g_ch[i]->device == g_cur_dev)
            free_chan(g_ch[i]);
    g_out_init[g_cur_dev] = 0;
    OK(1);
}

BASSDEF BOOL BASS_SetDevice(DWORD device)
{
    lock();
    if (device > 1) FAIL(BASS_ERROR_DEVICE, 0);
    if (!g_out_init[device]) FAIL(BASS_ERROR_INIT, 0);
    g_cur_dev = (int)device;
    OK(1);
}

BASSDEF DWORD BASS_GetDevice(void)
{
    lock();
    if (g_cur_dev < 0 || !g_out_init[g_cur_dev]) FAIL(BASS_ERROR_INIT, (DWORD)-1);
    OK((DWORD)g_cur_dev);
}

BASSDEF BOOL BASS_GetInfo(BASS_INFO *info)
{
    lock();
    if (g_cur_dev < 0 || !g_out_init[g_cur_dev]) FAIL(BASS_ERROR_INIT, 0);
    memset(info, 0, sizeof *info);
    info->minrate = 8000;
    info->maxrate = 192000;
    info->initflags = g_out_flags[g_cur_dev];
    info->speakers = 2;
    info->freq = g_out_freq[g_cur_dev];
    OK(1);
}

BASSDEF BOOL BASS_SetConfig(DWORD option, DWORD value)
{
    lock();
    if (option >= 128) FAIL(BASS_ERROR_ILLPARAM, 0);
    g_config[option] = value;
    OK(1);
}

BASSDEF DWORD BASS_GetConfig(DWORD option)
{
    lock();
    if (option >= 128) FAIL(BASS_ERROR_ILLPARAM, (DWORD)-1);
    OK(g_config[option]);
}

/* ---- streams ---- */
BASSDEF DWORD BASS_StreamCreate(DWORD freq, DWORD chans, DWORD flags, void *proc, void *user)
{
    (void)user;
    lock();
    if ((uint32_t)(uintptr_t)proc != 0xFFFFFFFFu) FAIL(BASS_ERROR_NOTAVAIL, 0); /* STREAMPROC_PUSH only */
    if (!freq || !chans) FAIL(BASS_ERROR_FORMAT, 0);
    int decode = (flags & BASS_STREAM_DECODE) != 0;
    if (!decode && (g_cur_dev < 0 || !g_out_init[g_cur_dev])) FAIL(BASS_ERROR_INIT, 0);
    chan *c = new_chan(CH_PUSH, freq, chans, flags);
    if (!c) FAIL(BASS_ERROR_NOCHAN, 0);
    c->ctype = BASS_CTYPE_STREAM;
    c->buffer_bytes = (DWORD)((double)g_config[BASS_CONFIG_BUFFER] * freq / 1000) * chans * c->bps;
    c->last = now();
    OK(c->handle);
}

BASSDEF DWORD BASS_StreamPutData(DWORD handle, const void *buffer, DWORD length)
{
    lock();
    chan *c = get(handle);
    if (!c || c->kind != CH_PUSH) FAIL(BASS_ERROR_HANDLE, (DWORD)-1);
    DWORD n = length & ~BASS_STREAMPROC_END;
    if (c->ended && n) FAIL(BASS_ERROR_ENDED, (DWORD)-1);
    if (length & BASS_STREAMPROC_END) c->ended = 1;
    if (n && !buffer) FAIL(BASS_ERROR_ILLPARAM, (DWORD)-1);
    c->pushed += n;
    if (c->flags & BASS_STREAM_DECODE) {
        if (c->fifo_len + n > c->fifo_cap) {
            c->fifo_cap = (c->fifo_len + n) * 2;
            c->fifo = realloc(c->fifo, c->fifo_cap);
        }
        memcpy(c->fifo + c->fifo_len, buffer, n);
        c->fifo_len += n;
        OK((DWORD)c->fifo_len);
    }
    play_update(c);
    double unplayed = c->pushed - c->played;
    OK(unplayed > c->buffer_bytes ? (DWORD)(unplayed - c->buffer_bytes) : 0);
}

BASSDEF DWORD BASS_StreamCreateFile(BOOL mem, const char *file, QWORD offset, QWORD length, DWORD flags)
{
    (void)length;
    lock();
    if (mem || offset) FAIL(BASS_ERROR_NOTAVAIL, 0);
    char *path = stub_resolve_path(file);
    if (!path) FAIL(BASS_ERROR_FILEOPEN, 0);
    decoder d;
    int e = dec_open(&d, path, (flags & BASS_STREAM_PRESCAN) != 0);
    if (e) { free(path); FAIL(e, 0); }
    if (!(flags & BASS_STREAM_DECODE) && (g_cur_dev < 0 || !g_out_init[g_cur_dev])) {
        dec_close(&d);
        free(path);
        FAIL(BASS_ERROR_INIT, 0);
    }
    chan *c = new_chan(CH_FILE, (DWORD)d.rate, (DWORD)d.chans, flags);
    if (!c) { dec_close(&d); free(path); FAIL(BASS_ERROR_NOCHAN, 0); }
    c->dec = d;
    c->filename = path;
    c->ctype = d.type == DEC_OGG ? BASS_CTYPE_STREAM_OGG : d.type == DEC_MP3 ? BASS_CTYPE_STREAM_MP3
             : d.wfmt == 3 ? BASS_CTYPE_STREAM_WAV_FLOAT : BASS_CTYPE_STREAM_WAV_PCM;
    c->origres = d.type == DEC_WAV ? (DWORD)d.bits : 0;
    OK(c->handle);
}

BASSDEF BOOL BASS_StreamFree(DWORD handle)
{
    lock();
    chan *c = get(handle);
    if (!c) FAIL(BASS_ERROR_HANDLE, 0);
    free_chan(c);
    OK(1);
}

/* ---- channels ---- */
BASSDEF BOOL BASS_ChannelGetInfo(DWORD handle, BASS_CHANNELINFO *info)
{
    lock();
    chan *c = get(handle);
    if (!c) FAIL(BASS_ERROR_HANDLE, 0);
    info->freq = c->freq;
    info->chans = c->chans;
    info->flags = c->flags;
    info->ctype = c->ctype;
    info->origres = c->origres;
    info->plugin = 0;
    info->sample = 0;
    info->filename = c->filename;
    OK(1);
}

static void tap(chan *c, const void *data, DWORD n)
{
    for (int i = 0; i < MAXTAPS; i++) if (c->taps[i] && n) c->taps[i](c->tap_ctx[i], data, n);
}

BASSDEF DWORD BASS_ChannelGetData(DWORD handle, void *buffer, DWORD length)
{
    lock();
    chan *c = get(handle);
    if (!c) FAIL(BASS_ERROR_HANDLE, (DWORD)-1);
    DWORD fbytes = c->chans * c->bps;
    if (c->kind == CH_REC) {
        int64_t avail = rec_available(c);
        if (length == 0) OK((DWORD)(avail * fbytes));
        long n = (long)(length / fbytes);
        if (n > avail) n = (long)avail;
        float *f = malloc(sizeof(float) * c->chans * (n + 1));
        rec_frames(c, f, n);
        put_samples(c, f, buffer, n * c->chans);
        free(f);
        c->rec_read += n;
        c->read += (QWORD)n * fbytes;
        tap(c, buffer, n * fbytes);
        OK(n * fbytes);
    }
    if (c->kind == CH_PUSH && !(c->flags & BASS_STREAM_DECODE)) {
        if (length) FAIL(BASS_ERROR_NOTAVAIL, (DWORD)-1);
        play_update(c);
        double unplayed = c->pushed - c->played;
        OK((DWORD)(unplayed < c->buffer_bytes ? unplayed : c->buffer_bytes));
    }
    if (length == 0) FAIL(BASS_ERROR_DECODE, (DWORD)-1);
    if (c->kind == CH_PUSH) {
        DWORD n = length / fbytes * fbytes;
        if (n > c->fifo_len) n = (DWORD)c->fifo_len;
        if (n == 0 && c->ended) FAIL(BASS_ERROR_ENDED, (DWORD)-1);
        memcpy(buffer, c->fifo, n);
        memmove(c->fifo, c->fifo + n, c->fifo_len - n);
        c->fifo_len -= n;
        c->read += n;
        tap(c, buffer, n);
        OK(n);
    }
    if (c->dec.pos >= c->dec.frames) FAIL(BASS_ERROR_ENDED, (DWORD)-1);
    long frames = (long)(length / fbytes);
    float *f = malloc(sizeof(float) * c->chans * (frames + 1));
    long n = dec_read(&c->dec, f, frames);
    if (n <= 0) { free(f); c->dec.frames = c->dec.pos; FAIL(BASS_ERROR_ENDED, (DWORD)-1); }
    put_samples(c, f, buffer, n * c->chans);
    free(f);
    tap(c, buffer, n * fbytes);
    OK(n * fbytes);
}

BASSDEF QWORD BASS_ChannelGetLength(DWORD handle, DWORD mode)
{
    lock();
    chan *c = get(handle);
    if (!c) FAIL(BASS_ERROR_HANDLE, (QWORD)-1);
    if (mode != 0 || c->kind != CH_FILE) FAIL(BASS_ERROR_NOTAVAIL, (QWORD)-1);
    OK((QWORD)c->dec.frames * c->chans * c->bps);
}

BASSDEF QWORD BASS_ChannelGetPosition(DWORD handle, DWORD mode)
{
    lock();
    chan *c = get(handle);
    if (!c) FAIL(BASS_ERROR_HANDLE, (QWORD)-1);
    if (mode != 0) FAIL(BASS_ERROR_NOTAVAIL, (QWORD)-1);
    if (c->kind == CH_FILE) OK((QWORD)c->dec.pos * c->chans * c->bps);
    if (c->kind == CH_PUSH && !(c->flags & BASS_STREAM_DECODE)) { play_update(c); OK((QWORD)c->played); }
    OK(c->read);
}

BASSDEF BOOL BASS_ChannelSetPosition(DWORD handle, QWORD pos, DWORD mode)
{
    lock();
    chan *c = get(handle);
    if (!c) FAIL(BASS_ERROR_HANDLE, 0);
    if (mode != 0 || c->kind != CH_FILE) FAIL(BASS_ERROR_NOTAVAIL, 0);
    QWORD frame = pos / (c->chans * c->bps);
    if (frame > (QWORD)c->dec.frames || !dec_seek(&c->dec, (int64_t)frame)) FAIL(BASS_ERROR_POSITION, 0);
    OK(1);
}

BASSDEF double BASS_ChannelBytes2Seconds(DWORD handle, QWORD pos)
{
    lock();
    chan *c = get(handle);
    if (!c) FAIL(BASS_ERROR_HANDLE, -1);
    OK((double)pos / ((double)c->freq * c->chans * c->bps));
}

BASSDEF BOOL BASS_ChannelSetAttribute(DWORD handle, DWORD attrib, float value)
{
    lock();
    chan *c = get(handle);
    if (!c) FAIL(BASS_ERROR_HANDLE, 0);
    if (attrib >= 16) FAIL(BASS_ERROR_ILLPARAM, 0);
    c->attrib[attrib] = value;
    OK(1);
}

BASSDEF BOOL BASS_ChannelPlay(DWORD handle, BOOL restart)
{
    lock();
    chan *c = get(handle);
    if (!c) FAIL(BASS_ERROR_HANDLE, 0);
    if (c->kind == CH_REC) {
        if (restart || !c->playing) {
            c->rec_read = c->rec_base = 0;
            c->last = now();
        }
        c->playing = 1;
        OK(1);
    }
    if (c->flags & BASS_STREAM_DECODE) FAIL(BASS_ERROR_DECODE, 0);
    if (c->kind == CH_FILE) FAIL(BASS_ERROR_NOTAVAIL, 0); /* file playback is not used */
    play_update(c);
    if (restart) c->played = c->pushed;
    c->playing = 1;
    OK(1);
}

BASSDEF BOOL BASS_ChannelStop(DWORD handle)
{
    lock();
    chan *c = get(handle);
    if (!c) FAIL(BASS_ERROR_HANDLE, 0);
    if (c->kind == CH_REC) { free_chan(c); OK(1); } /* a stopped recording is freed */
    if (c->flags & BASS_STREAM_DECODE) FAIL(BASS_ERROR_DECODE, 0);
    play_update(c);
    c->playing = 0;
    OK(1);
}

BASSDEF BOOL BASS_ChannelLock(DWORD handle, BOOL lk)
{
    lock();
    chan *c = get(handle);
    if (!c) FAIL(BASS_ERROR_HANDLE, 0);
    if (c->kind == CH_PUSH) {
        if (!lk) c->locked = 0;
        play_update(c);
        c->locked = lk != 0;
    }
    OK(1);
}

/* ---- recording ---- */
BASSDEF BOOL BASS_RecordGetDeviceInfo(DWORD device, BASS_DEVICEINFO *info)
{
    lock();
    if (device > 0) FAIL(BASS_ERROR_DEVICE, 0);
    info->name = "Line In";
    info->driver = "default";
    info->flags = BASS_DEVICE_ENABLED | BASS_DEVICE_DEFAULT | BASS_DEVICE_TYPE_LINE | (g_rec_init ? BASS_DEVICE_INIT : 0);
    OK(1);
}

BASSDEF BOOL BASS_RecordInit(int device)
{
    lock();
    if (device == -1) device = 0;
    if (device != 0) FAIL(BASS_ERROR_DEVICE, 0);
    if (g_rec_init) FAIL(BASS_ERROR_ALREADY, 0);
    g_rec_init = 1;
    g_cur_rec = 0;
    OK(1);
}

BASSDEF BOOL BASS_RecordFree(void)
{
    lock();
    if (g_cur_rec < 0 || !g_rec_init) FAIL(BASS_ERROR_INIT, 0);
    for (int i = 0; i < MAXCH; i++) if (g_ch[i] && g_ch[i]->kind == CH_REC) free_chan(g_ch[i]);
    g_rec_init = 0;
    OK(1);
}

BASSDEF BOOL BASS_RecordSetDevice(DWORD device)
{
    lock();
    if (device > 0) FAIL(BASS_ERROR_DEVICE, 0);
    if (!g_rec_init) FAIL(BASS_ERROR_INIT, 0);
    g_cur_rec = 0;
    OK(1);
}

BASSDEF DWORD BASS_RecordGetDevice(void)
{
    lock();
    if (g_cur_rec < 0 || !g_rec_init) FAIL(BASS_ERROR_INIT, (DWORD)-1);
    OK((DWORD)g_cur_rec);
}

BASSDEF BOOL BASS_RecordGetInfo(BASS_RECORDINFO *info)
{
    lock();
    if (!g_rec_init) FAIL(BASS_ERROR_INIT, 0);
    memset(info, 0, sizeof *info);
    info->formats = 2u << 24; /* channel count in the top byte */
    info->inputs = 1;
    info->singlein = 1;
    info->freq = 44100;
    OK(1);
}

BASSDEF DWORD BASS_RecordStart(DWORD freq, DWORD chans, DWORD flags, void *proc, void *user)
{
    (void)user;
    lock();
    if (!g_rec_init) FAIL(BASS_ERROR_INIT, 0);
    if (proc) FAIL(BASS_ERROR_NOTAVAIL, 0); /* data is taken with BASS_ChannelGetData */
    if (!freq) freq = 44100;
    if (!chans || chans > 8) chans = 2;
    chan *c = new_chan(CH_REC, freq, chans, flags & ~0xFFFF0000u);
    if (!c) FAIL(BASS_ERROR_NOCHAN, 0);
    c->ctype = BASS_CTYPE_RECORD;
    char *path = stub_resolve_path(getenv("DRAVATIX_INPUT_WAV"));
    if (path && dec_open(&c->dec, path, 0) == 0) {
        c->has_src = 1;
        c->step = (double)c->dec.rate / freq;
        c->blk = malloc(sizeof(float) * 4096 * c->dec.chans);
        src_frame(c, c->fa);
        src_frame(c, c->fb);
    }
    free(path);
    c->playing = !(flags & BASS_RECORD_PAUSE);
    c->last = now();
    OK(c->handle);
}
