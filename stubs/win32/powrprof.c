/* Stands in for powrprof.dll's PowerRegisterSuspendResumeNotification on Linux: the registration is
   kept and a handle handed back (no suspend or resume is reported here). */
#include <stdint.h>

typedef struct { void *Callback; void *Context; } DEVICE_NOTIFY_SUBSCRIBE_PARAMETERS;

static DEVICE_NOTIFY_SUBSCRIBE_PARAMETERS registered[16];
static int count;

uint32_t PowerRegisterSuspendResumeNotification(uint32_t flags, DEVICE_NOTIFY_SUBSCRIBE_PARAMETERS *recipient, void **handle)
{
    if (!recipient || !handle || count == 16) return 87;   /* ERROR_INVALID_PARAMETER */
    registered[count] = *recipient;
    *handle = &registered[count++];
    return 0;
}
