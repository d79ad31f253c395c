/* Shared declarations of the BASS stand-in (bass.c, bassenc.c, basswma.c, tags.cpp), which are
 * built into one library, libbass.so. Only the functions marked BASSDEF are exported. */
#ifndef BASS_STUB_H
#define BASS_STUB_H
#include <stdint.h>

#ifdef __cplusplus
extern "C" {
#endif

#define BASSDEF __attribute__((visibility("default")))

typedef uint32_t DWORD;
typedef uint64_t QWORD;
typedef int BOOL;

/* Error codes and flags of the BASS API. */
enum {
    BASS_OK = 0, BASS_ERROR_FILEOPEN = 2, BASS_ERROR_HANDLE = 5, BASS_ERROR_FORMAT = 6,
    BASS_ERROR_POSITION = 7, BASS_ERROR_INIT = 8, BASS_ERROR_START = 9, BASS_ERROR_ALREADY = 14,
    BASS_ERROR_NOCHAN = 18, BASS_ERROR_ILLPARAM = 20, BASS_ERROR_DEVICE = 23, BASS_ERROR_CREATE = 33,
    BASS_ERROR_NOTAVAIL = 37, BASS_ERROR_DECODE = 38, BASS_ERROR_FILEFORM = 41, BASS_ERROR_CODEC = 44,
    BASS_ERROR_ENDED = 45, BASS_ERROR_UNKNOWN = -1, BASS_ERROR_WMA = 1001
};
#define BASS_SAMPLE_FLOAT 0x100
#define BASS_STREAM_DECODE 0x200000
#define BASS_STREAM_PRESCAN 0x20000
#define BASS_STREAMPROC_END 0x80000000u

typedef struct {
    DWORD freq, chans, flags, ctype, origres, plugin, sample;
    const char *filename;
} BASS_CHANNELINFO;

BASSDEF DWORD BASS_ErrorGetCode(void);
BASSDEF BOOL BASS_ChannelGetInfo(DWORD handle, BASS_CHANNELINFO *info);

/* Sets the calling thread's error code, as BASS_ErrorGetCode reports it. */
void stub_set_error(int code);

/* A tap sees every block that BASS_ChannelGetData returns from the channel, in the channel's
 * sample format; when the channel is freed it is called once with data NULL. */
typedef void (*stub_tap)(void *ctx, const void *data, DWORD length);
int stub_channel_add_tap(DWORD handle, stub_tap tap, void *ctx);
void stub_channel_remove_tap(DWORD handle, void *ctx);

/* Opens a path as given, else with its backslashes turned into slashes (the code builds paths
 * with "\"). Returns a malloc'd path that exists, or NULL. */
char *stub_resolve_path(const char *path);

#ifdef __cplusplus
}
#endif
#endif
