/*
 * Stand-in for the Windows CE system DLLs (coredll.dll) that the programs call through
 * P/Invoke. Built by the build beside each program as libcoredll.so (and under the other
 * spellings the code imports). Sound, LEDs and the HTC compass driver are devices: sound and
 * LED calls write one line to stderr saying what would sound or light; the compass driver
 * ("SEN0:") reads its readings from the file named by the environment variable
 * SEN0_COMPASS_FILE, one "x y z" line per read, back to the first line at the end. Power
 * states are a device too: SetSystemPowerState says on stderr what it would do. Window class
 * names: see GetClassName.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef uint16_t WCHAR;

#define SND_ASYNC 0x1
#define SND_MEMORY 0x4
#define DIO_INIT 0x3000001
#define DIO_QUIT 0x3000002
#define DIO_READ 0x3000003
#define SEN0_HANDLE ((void *)0x5E0)
#define INVALID_HANDLE_VALUE ((void *)-1)

/* Strings come as UTF-16 from DllImport with CharSet.Unicode, but as 8-bit text from Visual
 * Basic's Declare Unicode under Mono: a zero second byte tells the two apart. */
static int name_equals(const void *name, const char *text)
{
    const unsigned char *bytes = name;
    const WCHAR *wide = name;
    if (!name)
        return 0;
    if (bytes[0] && !bytes[1]) {
        while (*text && *wide == (WCHAR)(unsigned char)*text) {
            wide++;
            text++;
        }
        return *wide == 0 && *text == 0;
    }
    return strcmp((const char *)bytes, text) == 0;
}

int PlaySound(const unsigned char *sound, void *module, int flags)
{
    (void)module;
    if (!sound)
        return 0;
    if (flags & SND_MEMORY) {
        uint32_t riff_size = 0;
        memcpy(&riff_size, sound + 4, sizeof riff_size);
        fprintf(stderr, "coredll PlaySound: would play a %u-byte wave from memory%s\n",
                (unsigned)riff_size + 8, (flags & SND_ASYNC) ? " (async)" : "");
    } else {
        fprintf(stderr, "coredll PlaySound: would play a sound by name (flags 0x%x)\n", flags);
    }
    return 1;
}

/* NLED_COUNT_INFO_ID is 0: one LED (the vibrator) is reported. */
int NLedGetDeviceInfo(uint32_t id, int32_t *output)
{
    if (id != 0 || !output)
        return 0;
    output[0] = 1;
    return 1;
}

/* NLED_SETTINGS_INFO: LedNum, OffOnBlink, then the cycle times. */
int NLedSetDevice(uint32_t id, const uint32_t *settings)
{
    static const char *modes[] = {"off", "on", "blinking"};
    if (id != 2 || !settings)
        return 0;
    fprintf(stderr, "coredll NLedSetDevice: LED %u would be %s\n", settings[0],
            settings[1] < 3 ? modes[settings[1]] : "unknown");
    return 1;
}

void *CreateFile(const void *name, int access, int share, void *security, int disposition,
                 int flags, void *template_file)
{
    (void)access; (void)share; (void)security; (void)disposition; (void)flags; (void)template_file;
    return name_equals(name, "SEN0:") ? SEN0_HANDLE : INVALID_HANDLE_VALUE;
}

int RegisterService(const void *type, int index, const void *library, int info)
{
    (void)index; (void)library; (void)info;
    return name_equals(type, "SEN");
}

/* The compass readings: short x, y, z, angle, d, then a 64-bit field. */
struct compass_data {
    int16_t x, y, z, angle, d;
    int64_t dummy;
};

static FILE *compass_file;

static void read_compass(struct compass_data *data)
{
    char line[256];
    int x = 0, y = 0, z = 0;
    memset(data, 0, sizeof *data);
    if (!compass_file)
        return;
    if (!fgets(line, sizeof line, compass_file)) {
        rewind(compass_file);
        if (!fgets(line, sizeof line, compass_file))
            return;
    }
    if (sscanf(line, "%d %d %d", &x, &y, &z) == 3) {
        data->x = (int16_t)x;
        data->y = (int16_t)y;
        data->z = (int16_t)z;
    }
}

int DeviceIoControl(void *device, int code, void *in, int in_size, void *out, int out_size,
                    int *returned, void *overlapped)
{
    const char *path;
    (void)in; (void)in_size; (void)out_size; (void)overlapped;
    if (device != SEN0_HANDLE)
        return 0;
    if (returned)
        *returned = 0;
    switch (code) {
    case DIO_INIT:
        if (compass_file)
            fclose(compass_file);
        path = getenv("SEN0_COMPASS_FILE");
        compass_file = (path && *path) ? fopen(path, "r") : NULL;
        fprintf(stderr, "coredll DeviceIoControl: SEN0 DIO_INIT\n");
        return 1;
    case DIO_READ:
        if (!out)
            return 0;
        read_compass((struct compass_data *)out);
        if (returned)
            *returned = (int)sizeof(struct compass_data);
        return 1;
    case DIO_QUIT:
        if (compass_file)
            fclose(compass_file);
        compass_file = NULL;
        fprintf(stderr, "coredll DeviceIoControl: SEN0 DIO_QUIT\n");
        return 1;
    }
    return 0;
}

int SetSystemPowerState(const void *state, int flags, int options)
{
    (void)state;
    fprintf(stderr, "coredll SetSystemPowerState: would %s (state 0x%x, options 0x%x)\n",
            (flags & 0x00800000) ? "reset the device" : "change the power state", flags, options);
    return 0;
}

/* Windows under Mono's X11 driver carry no window class name (no WM_CLASS either), so the
 * name is empty for every window: 0 characters. */
int GetClassName(void *window, char *name, int size)
{
    (void)window;
    if (name && size > 0)
        name[0] = 0;
    return 0;
}
