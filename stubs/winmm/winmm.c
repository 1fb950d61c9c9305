/*
 * Stand-in for Windows' winmm.dll, which can't be had here: the two calls the program makes.
 * It plays no sound. PlaySound waits for the length of the .wav it is given (the program plays
 * synchronously) and returns true, or returns false at once for a file it can't open or read as
 * a .wav. waveOutSetVolume returns 0 (MMSYSERR_NOERROR). Each call prints one
 * line on stderr, or appends it to the file that WINMM_STANDIN_LOG names.
 * The name is opened as it is given, as Mono's own file calls do: a backslash is part of a file name.
 */
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

static void note(const char *format, ...)
{
    const char *path = getenv("WINMM_STANDIN_LOG");
    FILE *out = path && *path ? fopen(path, "a") : NULL;
    va_list args;
    va_start(args, format);
    vfprintf(out ? out : stderr, format, args);
    va_end(args);
    fputc('\n', out ? out : stderr);
    if (out)
        fclose(out);
}

static uint32_t little_endian(const unsigned char *bytes)
{
    return bytes[0] | bytes[1] << 8 | bytes[2] << 16 | (uint32_t)bytes[3] << 24;
}

/* Seconds of sound in a RIFF WAVE file: its data chunk's size over its bytes a second; -1 if it is none. */
static double wav_seconds(FILE *file)
{
    unsigned char chunk[16];
    uint32_t byte_rate = 0;
    if (fread(chunk, 1, 12, file) != 12 || memcmp(chunk, "RIFF", 4) || memcmp(chunk + 8, "WAVE", 4))
        return -1;
    while (fread(chunk, 1, 8, file) == 8) {
        uint32_t size = little_endian(chunk + 4);
        if (!memcmp(chunk, "data", 4))
            return byte_rate ? (double)size / byte_rate : -1;
        if (!memcmp(chunk, "fmt ", 4)) {
            if (size < 16 || fread(chunk, 1, 16, file) != 16)
                return -1;
            byte_rate = little_endian(chunk + 8);
            size -= 16;
        }
        if (fseek(file, size + (size & 1), SEEK_CUR))
            return -1;
    }
    return -1;
}

int PlaySound(const char *name, int hmod, int flags)
{
    FILE *file = name ? fopen(name, "rb") : NULL;
    double seconds = file ? wav_seconds(file) : -1;
    if (file)
        fclose(file);
    if (seconds < 0) {
        note("PlaySound %s: cannot play it", name ? name : "(null)");
        return 0;
    }
    note("PlaySound %s: %.3f s", name, seconds);
    usleep((useconds_t)(seconds * 1000000));
    return 1;
}

int waveOutSetVolume(int device, uint32_t volume)
{
    note("waveOutSetVolume %d: 0x%08X", device, volume);
    return 0;
}
