/* Stands in for kernel32.dll on a Linux desktop: the two functions obrenix.lib.WinAPI declares. Mono's
   own config sends kernel32.dll into the runtime, so obrenix.lib's app.config maps it to this library. */
#include <dirent.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <unistd.h>

typedef struct {
    uint8_t ACLineStatus, BatteryFlag, BatteryLifePercent, SystemStatusFlag;
    int32_t BatteryLifeTime, BatteryFullLifeTime;
} SYSTEM_POWER_STATUS;

/* A console program here always has its console; the process id serves as its window handle. */
void *GetConsoleWindow(void) { return (void *)(intptr_t)getpid(); }

static int read_line(const char *dir, const char *name, const char *file, char *buf, int size)
{
    char path[512];
    FILE *f;
    snprintf(path, sizeof path, "%s/%s/%s", dir, name, file);
    if (!(f = fopen(path, "r"))) return 0;
    if (!fgets(buf, size, f)) buf[0] = 0;
    fclose(f);
    buf[strcspn(buf, "\n")] = 0;
    return 1;
}

/* The AC line from the kernel's mains supplies (a machine without one is a desktop on mains); the
   battery fields say unknown (255, -1). */
int GetSystemPowerStatus(SYSTEM_POWER_STATUS *s)
{
    const char *dir = "/sys/class/power_supply";
    char type[32], value[32];
    struct dirent *e;
    DIR *d = opendir(dir);
    int mains = 0, online = 0;
    memset(s, 0, sizeof *s);
    s->BatteryFlag = s->BatteryLifePercent = 255;
    s->BatteryLifeTime = s->BatteryFullLifeTime = -1;
    while (d && (e = readdir(d))) {
        if (!read_line(dir, e->d_name, "type", type, sizeof type)) continue;
        if (!strcmp(type, "Mains") && read_line(dir, e->d_name, "online", value, sizeof value)) {
            mains = 1;
            online |= value[0] == '1';
        }
    }
    if (d) closedir(d);
    s->ACLineStatus = !mains || online;
    return 1;
}
