/* Stand-in for basswma.dll, the BASS Windows Media add-on (Windows only, not served), with the
 * three calls the project makes: BASS_WMA_EncodeOpenFile starts Debian's ffmpeg encoding to a
 * WMA file (wmav2), BASS_WMA_EncodeWrite hands it PCM samples, BASS_WMA_EncodeClose finishes. */
#define _GNU_SOURCE
#include "bass_stub.h"
#include <fcntl.h>
#include <pthread.h>
#include <spawn.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/socket.h>
#include <sys/wait.h>
#include <unistd.h>

extern char **environ;

#define MAXWMA 16
typedef struct { DWORD handle; pid_t pid; int fd; } wma;
static wma *g_wma[MAXWMA];
static DWORD g_serial = 1;
static pthread_mutex_t g_lock = PTHREAD_MUTEX_INITIALIZER;

static wma *get(DWORD h)
{
    wma *w = g_wma[h % MAXWMA];
    return w && w->handle == h ? w : NULL;
}

BASSDEF DWORD BASS_WMA_EncodeOpenFile(DWORD freq, DWORD chans, DWORD flags, DWORD bitrate, const char *file)
{
    if (chans < 1 || chans > 2 || freq < 8000 || freq > 48000 || bitrate < 8000) {
        stub_set_error(BASS_ERROR_NOTAVAIL);
        return 0;
    }
    char *path = strdup(file ? file : "");
    /* A Windows path's "\" is a folder separator here too, never part of a new file's name. */
    for (char *c = path; *c; c++) if (*c == '\\') *c = '/';
    int fd = open(path, O_WRONLY | O_CREAT | O_TRUNC, 0644);
    if (fd < 0) { free(path); stub_set_error(BASS_ERROR_CREATE); return 0; }
    close(fd);

    char rate[16], ch[8], br[16], *out = malloc(strlen(path) + 6);
    snprintf(rate, sizeof rate, "%u", freq);
    snprintf(ch, sizeof ch, "%u", chans);
    snprintf(br, sizeof br, "%u", bitrate);
    sprintf(out, "file:%s", path);
    free(path);
    char *argv[] = {"ffmpeg", "-hide_banner", "-loglevel", "error", "-y", "-f",
                    flags & BASS_SAMPLE_FLOAT ? "f32le" : "s16le", "-ar", rate, "-ac", ch, "-i", "pipe:0",
                    "-c:a", "wmav2", "-b:a", br, out, NULL};
    int sv[2];
    if (socketpair(AF_UNIX, SOCK_STREAM | SOCK_CLOEXEC, 0, sv)) { free(out); stub_set_error(BASS_ERROR_UNKNOWN); return 0; }
    posix_spawn_file_actions_t fa;
    posix_spawn_file_actions_init(&fa);
    posix_spawn_file_actions_adddup2(&fa, sv[1], 0);
    pid_t pid;
    int r = posix_spawnp(&pid, "ffmpeg", &fa, NULL, argv, environ);
    posix_spawn_file_actions_destroy(&fa);
    free(out);
    close(sv[1]);
    if (r) { close(sv[0]); stub_set_error(BASS_ERROR_WMA); return 0; }

    pthread_mutex_lock(&g_lock);
    int slot = -1;
    for (int i = 1; i < MAXWMA && slot < 0; i++) if (!g_wma[i]) slot = i;
    if (slot < 0) {
        pthread_mutex_unlock(&g_lock);
        close(sv[0]);
        waitpid(pid, NULL, 0);
        stub_set_error(BASS_ERROR_NOCHAN);
        return 0;
    }
    wma *w = calloc(1, sizeof *w);
    w->handle = (g_serial++ & 0xFFFFF) * MAXWMA + slot;
    w->pid = pid;
    w->fd = sv[0];
    g_wma[slot] = w;
    pthread_mutex_unlock(&g_lock);
    stub_set_error(BASS_OK);
    return w->handle;
}

BASSDEF BOOL BASS_WMA_EncodeWrite(DWORD handle, const void *buffer, DWORD length)
{
    pthread_mutex_lock(&g_lock);
    wma *w = get(handle);
    int ok = w != NULL;
    for (DWORD done = 0; ok && done < length;) {
        ssize_t n = send(w->fd, (const char *)buffer + done, length - done, MSG_NOSIGNAL);
        if (n <= 0) ok = 0;
        else done += (DWORD)n;
    }
    pthread_mutex_unlock(&g_lock);
    stub_set_error(ok ? BASS_OK : w ? BASS_ERROR_WMA : BASS_ERROR_HANDLE);
    return ok;
}

BASSDEF BOOL BASS_WMA_EncodeClose(DWORD handle)
{
    pthread_mutex_lock(&g_lock);
    wma *w = get(handle);
    if (w) g_wma[handle % MAXWMA] = NULL;
    pthread_mutex_unlock(&g_lock);
    if (!w) { stub_set_error(BASS_ERROR_HANDLE); return 0; }
    int status = 0;
    close(w->fd);
    waitpid(w->pid, &status, 0);
    free(w);
    int ok = WIFEXITED(status) && WEXITSTATUS(status) == 0;
    stub_set_error(ok ? BASS_OK : BASS_ERROR_WMA);
    return ok;
}
