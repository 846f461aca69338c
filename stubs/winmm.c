/* Stand-in for Windows' winmm.dll, built as libwinmm.so for Mono. It holds only what modAPI
 * calls: mciSendStringA, answering the MCI command strings that the program sends, case aside:
 *   open "FILE" alias NAME, set NAME time format ms, play NAME, status NAME position,
 *   status NAME length, stop NAME, close NAME.
 * There is no sound device: nothing is heard. A device holds its WAV file open from open to close;
 * its length comes from the file's own header, and its position is the time since play, up to the
 * length. */
#include <stdio.h>
#include <stdint.h>
#include <string.h>
#include <strings.h>
#include <time.h>

#define MCIERR_UNRECOGNIZED_KEYWORD 259
#define MCIERR_UNRECOGNIZED_COMMAND 261
#define MCIERR_INVALID_DEVICE_NAME 263
#define MCIERR_FILE_NOT_FOUND 275
#define MCIERR_DUPLICATE_ALIAS 289
#define MCIERR_INVALID_FILE 296
#define MAX_DEVICES 16

typedef struct {
    char alias[64];
    FILE *file;
    long length;     /* ms */
    long position;   /* ms, while not playing */
    long started;    /* ms on the monotonic clock, while playing */
    int playing;
} Device;

static Device devices[MAX_DEVICES];

static long now_ms(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return ts.tv_sec * 1000L + ts.tv_nsec / 1000000L;
}

static uint32_t le32(const unsigned char *b)
{
    return b[0] | b[1] << 8 | b[2] << 16 | (uint32_t)b[3] << 24;
}

/* The length in ms of a RIFF WAVE file: its data size over its byte rate; -1 when unreadable. */
static long wav_length(FILE *file)
{
    unsigned char head[12], chunk[8], format[12];
    uint32_t byte_rate = 0;

    if (fread(head, 1, 12, file) != 12 || memcmp(head, "RIFF", 4) || memcmp(head + 8, "WAVE", 4))
        return -1;
    while (fread(chunk, 1, 8, file) == 8) {
        uint32_t size = le32(chunk + 4);
        if (!memcmp(chunk, "fmt ", 4) && size >= 12) {
            if (fread(format, 1, 12, file) != 12)
                return -1;
            byte_rate = le32(format + 8);
            size -= 12;
        } else if (!memcmp(chunk, "data", 4)) {
            return byte_rate ? (long)((uint64_t)size * 1000 / byte_rate) : -1;
        }
        if (fseek(file, size + (size & 1), SEEK_CUR))
            return -1;
    }
    return -1;
}

static Device *find(const char *alias)
{
    for (int i = 0; i < MAX_DEVICES; i++)
        if (devices[i].file && !strcasecmp(devices[i].alias, alias))
            return &devices[i];
    return NULL;
}

static long position(const Device *device)
{
    long played = device->playing ? now_ms() - device->started : device->position;
    return played < device->length ? played : device->length;
}

static int open_device(const char *args)
{
    char path[4096], keyword[16], alias[64];
    Device *device = NULL;
    FILE *file;

    if (sscanf(args, " \"%4095[^\"]\" %15s %63s", path, keyword, alias) != 3 || strcasecmp(keyword, "alias"))
        return MCIERR_UNRECOGNIZED_KEYWORD;
    if (find(alias))
        return MCIERR_DUPLICATE_ALIAS;
    for (int i = 0; i < MAX_DEVICES && !device; i++)
        if (!devices[i].file)
            device = &devices[i];
    if (!device)
        return MCIERR_INVALID_DEVICE_NAME;
    if (!(file = fopen(path, "rb")))
        return MCIERR_FILE_NOT_FOUND;
    *device = (Device){.file = file, .length = wav_length(file)};
    if (device->length < 0) {
        fclose(file);
        device->file = NULL;
        return MCIERR_INVALID_FILE;
    }
    snprintf(device->alias, sizeof device->alias, "%s", alias);
    return 0;
}

int mciSendStringA(const char *command, char *reply, unsigned reply_length, int callback)
{
    char verb[16], alias[64], rest[64] = "";
    Device *device;

    (void)callback;
    if (reply && reply_length)
        reply[0] = '\0';
    if (!command || sscanf(command, "%15s", verb) != 1)
        return MCIERR_UNRECOGNIZED_COMMAND;
    if (!strcasecmp(verb, "open"))
        return open_device(strstr(command, verb) + strlen(verb));
    if (sscanf(command, "%*s %63s %63[^\n]", alias, rest) < 1)
        return MCIERR_INVALID_DEVICE_NAME;
    if (!(device = find(alias)))
        return MCIERR_INVALID_DEVICE_NAME;

    if (!strcasecmp(verb, "set")) {
        return strcasecmp(rest, "time format ms") && strcasecmp(rest, "time format milliseconds")
            ? MCIERR_UNRECOGNIZED_KEYWORD : 0;
    } else if (!strcasecmp(verb, "play")) {
        device->started = now_ms() - device->position;
        device->playing = 1;
    } else if (!strcasecmp(verb, "stop")) {
        device->position = position(device);
        device->playing = 0;
    } else if (!strcasecmp(verb, "close")) {
        fclose(device->file);
        device->file = NULL;
    } else if (!strcasecmp(verb, "status")) {
        long value;
        if (!strcasecmp(rest, "position"))
            value = position(device);
        else if (!strcasecmp(rest, "length"))
            value = device->length;
        else
            return MCIERR_UNRECOGNIZED_KEYWORD;
        if (reply && reply_length)
            snprintf(reply, reply_length, "%ld", value);
    } else {
        return MCIERR_UNRECOGNIZED_COMMAND;
    }
    return 0;
}
