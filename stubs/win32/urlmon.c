/* Stands in for urlmon.dll's session options on Linux: the user agent (URLMON_OPTION_USERAGENT) is
   kept for the process; until one is set it is a Mozilla/5.0 string naming this system (uname). */
#include <stdio.h>
#include <string.h>
#include <sys/utsname.h>

#define URLMON_OPTION_USERAGENT 0x10000001
#define S_OK 0
#define E_INVALIDARG ((int)0x80070057)
#define E_OUTOFMEMORY ((int)0x8007000E)

static char agent[1024];

int UrlMkSetSessionOption(int option, const char *buffer, int length, int reserved)
{
    if (option != URLMON_OPTION_USERAGENT || !buffer || length <= 0 || length >= (int)sizeof agent) return E_INVALIDARG;
    memcpy(agent, buffer, length);
    agent[length] = 0;
    return S_OK;
}

int UrlMkGetSessionOption(int option, char *buffer, int length, int *needed, int reserved)
{
    if (option != URLMON_OPTION_USERAGENT || !needed) return E_INVALIDARG;
    if (!agent[0]) {
        struct utsname u;
        uname(&u);
        snprintf(agent, sizeof agent, "Mozilla/5.0 (X11; %s %s)", u.sysname, u.machine);
    }
    *needed = (int)strlen(agent) + 1;
    if (!buffer || length < *needed) return E_OUTOFMEMORY;
    memcpy(buffer, agent, *needed);
    return S_OK;
}
