/* Stands in for powrprof.dll's PowerRegisterSuspendResumeNotification and
   PowerUnregisterSuspendResumeNotification on Linux: the registration is kept, a handle handed back
   and its slot freed again (no suspend or resume is reported here). */
#include <stdint.h>

typedef struct { void *Callback; void *Context; } DEVICE_NOTIFY_SUBSCRIBE_PARAMETERS;

static DEVICE_NOTIFY_SUBSCRIBE_PARAMETERS registered[16];

uint32_t PowerRegisterSuspendResumeNotification(uint32_t flags, DEVICE_NOTIFY_SUBSCRIBE_PARAMETERS *recipient, void **handle)
{
    int i = 0;
    while (i < 16 && registered[i].Callback) i++;
    if (!recipient || !handle || i == 16) return 87;   /* ERROR_INVALID_PARAMETER */
    registered[i] = *recipient;
    *handle = &registered[i];
    return 0;
}

uint32_t PowerUnregisterSuspendResumeNotification(DEVICE_NOTIFY_SUBSCRIBE_PARAMETERS *handle)
{
    if (!handle) return 87;
    handle->Callback = 0;
    return 0;
}
