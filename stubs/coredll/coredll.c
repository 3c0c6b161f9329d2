/*
 * Stand-in for the Windows CE system DLLs (coredll.dll) that the programs call through
 * P/Invoke. Built by the build beside each program as libcoredll.so (and under the other
 * spellings the code imports). Sound, LEDs and the HTC compass driver are devices: sound and
 * LED calls write one line to stderr saying what would sound or light; the compass driver
 * ("SEN0:") reads its readings from the file named by the environment variable
 * SEN0_COMPASS_FILE, one "x y z" line per read, back to the first line at the end. Power
 * states are a device too: SetSystemPowerState says on stderr what it would do. Window class
 * names: see GetClassName. Shortcuts (SHCreateShortcut) are written as Windows CE shortcut
 * files and file attributes read from the real files (nothing is in ROM here); the toolhelp.dll
 * process list and the process calls act on this machine's processes (/proc). SendMessage,
 * SystemIdleTimerReset and aygshell.dll's ExitWindowsEx only say on stderr what they would do.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <dirent.h>
#include <signal.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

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

/* The device's backslashes as this machine's slashes. */
static void device_path(const char *path, char *out, size_t size)
{
    size_t i;
    for (i = 0; path[i] && i + 1 < size; i++)
        out[i] = path[i] == '\\' ? '/' : path[i];
    out[i] = 0;
}

/* A Windows CE shortcut file: "<length>#<target>". */
int SHCreateShortcut(const char *shortcut, const char *target)
{
    char path[4096];
    FILE *file;
    if (!shortcut || !target)
        return 0;
    device_path(shortcut, path, sizeof path);
    file = fopen(path, "w");
    if (!file)
        return 0;
    fprintf(file, "%u#%s", (unsigned)strlen(target), target);
    return fclose(file) == 0;
}

/* The one caller reads only the ROM flag: a file that is there is a plain one (nothing is in
   ROM here), a missing one gives INVALID_FILE_ATTRIBUTES. */
#define FILE_ATTRIBUTE_NORMAL 0x80

uint32_t GetFileAttributes(const char *name)
{
    char path[4096];
    struct stat info;
    if (!name)
        return 0xFFFFFFFF;
    device_path(name, path, sizeof path);
    return stat(path, &info) == 0 ? FILE_ATTRIBUTE_NORMAL : 0xFFFFFFFF;
}

/* PROCESSENTRY32 as the programs marshal it: nine 32-bit fields, a 260-byte name, two more. */
struct process_entry {
    uint32_t dwSize, cntUsage, th32ProcessID, th32DefaultHeapID, th32ModuleID, cntThreads,
        th32ParentProcessID;
    int32_t pcPriClassBase;
    uint32_t dwFlags;
    char szExeFile[260];
    uint32_t th32MemoryBase, th32AccessKey;
};

struct snapshot {
    DIR *proc;
};

void *CreateToolhelp32Snapshot(uint32_t flags, uint32_t process)
{
    struct snapshot *snapshot;
    (void)flags; (void)process;
    snapshot = malloc(sizeof *snapshot);
    if (!snapshot)
        return INVALID_HANDLE_VALUE;
    snapshot->proc = opendir("/proc");
    if (!snapshot->proc) {
        free(snapshot);
        return INVALID_HANDLE_VALUE;
    }
    return snapshot;
}

/* The next process of the snapshot: its id and its name (/proc/<id>/comm). */
int Process32Next(struct snapshot *snapshot, struct process_entry *entry)
{
    struct dirent *next;
    char path[64];
    FILE *comm;
    if (!snapshot || snapshot == INVALID_HANDLE_VALUE || !entry)
        return 0;
    while ((next = readdir(snapshot->proc))) {
        char *end;
        unsigned long id = strtoul(next->d_name, &end, 10);
        if (*end || end == next->d_name)
            continue;
        snprintf(path, sizeof path, "/proc/%lu/comm", id);
        comm = fopen(path, "r");
        if (!comm)
            continue;
        memset(entry->szExeFile, 0, sizeof entry->szExeFile);
        if (fgets(entry->szExeFile, sizeof entry->szExeFile, comm))
            entry->szExeFile[strcspn(entry->szExeFile, "\n")] = 0;
        fclose(comm);
        entry->th32ProcessID = (uint32_t)id;
        entry->cntUsage = 1;
        return 1;
    }
    return 0;
}

int Process32First(struct snapshot *snapshot, struct process_entry *entry)
{
    if (!snapshot || snapshot == INVALID_HANDLE_VALUE)
        return 0;
    rewinddir(snapshot->proc);
    return Process32Next(snapshot, entry);
}

int CloseToolhelp32Snapshot(struct snapshot *snapshot)
{
    if (!snapshot || snapshot == INVALID_HANDLE_VALUE)
        return 0;
    closedir(snapshot->proc);
    free(snapshot);
    return 1;
}

/* The program file of the process whose id is given as the module. */
int GetModuleFileName(uint32_t module, char *name, int size)
{
    char path[64];
    ssize_t length;
    if (!name || size <= 0)
        return 0;
    snprintf(path, sizeof path, "/proc/%u/exe", module ? module : (uint32_t)getpid());
    length = readlink(path, name, (size_t)size - 1);
    if (length < 0)
        length = 0;
    name[length] = 0;
    return (int)length;
}

/* A process handle is its id; no such process gives none. */
void *OpenProcess(int access_rights, int inherit, uint32_t process)
{
    (void)access_rights; (void)inherit;
    return process && kill((pid_t)process, 0) == 0 ? (void *)(intptr_t)process : NULL;
}

int TerminateProcess(void *process, uint32_t exit_code)
{
    (void)exit_code;
    return process && kill((pid_t)(intptr_t)process, SIGKILL) == 0;
}

int CloseHandle(void *handle)
{
    return handle != NULL && handle != INVALID_HANDLE_VALUE;
}

int SendMessage(void *window, uint32_t message, int wparam, int lparam)
{
    fprintf(stderr, "coredll SendMessage: would send message 0x%x (%d, %d) to window %p\n",
            message, wparam, lparam, window);
    return 0;
}

void SystemIdleTimerReset(void)
{
    fprintf(stderr, "coredll SystemIdleTimerReset: would keep the device awake\n");
}

int ExitWindowsEx(uint32_t flags, int reserved)
{
    (void)reserved;
    fprintf(stderr, "aygshell ExitWindowsEx: would %s (flags 0x%x)\n",
            (flags & 2) ? "reset the device" : "shut down", flags);
    return 1;
}
