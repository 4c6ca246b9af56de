/* Stands in for dbghelp.dll's MiniDumpWriteDump on Linux: writes a minidump ("MDMP" header and stream
   directory) of the given process holding its /proc status, command line and memory maps as the
   Linux streams other minidump readers know; the dump type is kept in the header's flags, but no
   memory or thread contexts are copied. hFile is the file descriptor Mono hands out as handle. */
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <time.h>
#include <unistd.h>

typedef struct { uint32_t Signature, Version, NumberOfStreams, StreamDirectoryRva, CheckSum, TimeDateStamp; uint64_t Flags; } MINIDUMP_HEADER;
typedef struct { uint32_t StreamType, DataSize, Rva; } MINIDUMP_DIRECTORY;

static const struct { uint32_t type; const char *file; } streams[] = {
    {0x47670004, "status"}, {0x47670006, "cmdline"}, {0x47670009, "maps"}};
#define NSTREAMS 3

static char *slurp(const char *path, uint32_t *size)
{
    int fd = open(path, O_RDONLY);
    size_t cap = 4096, n = 0;
    ssize_t r;
    char *buf = malloc(cap);
    while (fd >= 0 && buf && (r = read(fd, buf + n, cap - n)) > 0)
        if ((n += r) == cap) buf = realloc(buf, cap *= 2);
    if (fd >= 0) close(fd);
    *size = (uint32_t)n;
    return buf;
}

static int write_all(int fd, const void *p, size_t n)
{
    for (ssize_t r; n; n -= r, p = (const char *)p + r)
        if ((r = write(fd, p, n)) <= 0) return 0;
    return 1;
}

int MiniDumpWriteDump(void *hProcess, int32_t processId, void *hFile, int32_t dumpType, void *exceptionParam, void *userStreamParam, void *callbackParam)
{
    int fd = (int)(intptr_t)hFile, ok;
    char path[64], *data[NSTREAMS];
    MINIDUMP_HEADER h = {0x504D444D, 0xA793, NSTREAMS, sizeof h, 0, (uint32_t)time(NULL), (uint32_t)dumpType};
    MINIDUMP_DIRECTORY dir[NSTREAMS];
    uint32_t rva = sizeof h + sizeof dir;
    for (int i = 0; i < NSTREAMS; i++) {
        snprintf(path, sizeof path, "/proc/%d/%s", processId, streams[i].file);
        data[i] = slurp(path, &dir[i].DataSize);
        dir[i].StreamType = streams[i].type;
        dir[i].Rva = rva;
        rva += dir[i].DataSize;
    }
    ok = write_all(fd, &h, sizeof h) && write_all(fd, dir, sizeof dir);
    for (int i = 0; i < NSTREAMS; i++) {
        ok = ok && write_all(fd, data[i], dir[i].DataSize);
        free(data[i]);
    }
    return ok;
}
