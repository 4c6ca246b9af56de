/* Stands in for user32.dll (Windows window manager) on a single-user Linux desktop: only the functions
   obrenix.lib.WinAPI declares. Window calls succeed on any window handle but 0, no screensaver runs, hotkeys
   register (no hotkey message ever arrives), and the last input is now. Errors go to errno, which
   Mono hands to Marshal.GetLastWin32Error. */
#include <errno.h>
#include <stdint.h>
#include <time.h>

#define ERROR_INVALID_PARAMETER 87
#define ERROR_INVALID_WINDOW_HANDLE 1400
#define SPI_GETSCREENSAVERRUNNING 114

typedef struct { uint32_t cbSize; uint32_t dwTime; } LASTINPUTINFO;

int SystemParametersInfo(int uiAction, int uiParam, int *pvParam, int fWinIni)
{
    if (uiAction != SPI_GETSCREENSAVERRUNNING || !pvParam) { errno = ERROR_INVALID_PARAMETER; return 0; }
    *pvParam = 0;
    return 1;
}

int SetWindowPos(void *hWnd, void *hWndInsertAfter, int x, int y, int cx, int cy, unsigned flags)
{
    if (!hWnd) { errno = ERROR_INVALID_WINDOW_HANDLE; return 0; }
    return 1;
}

int ShowWindow(void *hWnd, int nCmdShow) { return hWnd != 0; }

int ReleaseCapture(void) { return 1; }

intptr_t SendMessageW(void *hWnd, unsigned msg, intptr_t wParam, intptr_t lParam) { return 0; }

int RegisterHotKey(void *hWnd, int id, int fsModifiers, int vk) { return 1; }

int UnregisterHotKey(void *hWnd, int id) { return 1; }

int FlashWindowEx(void *pfwi) { return 1; }

/* The current tick: milliseconds since boot on the coarse clock, as GetTickCount and Mono's
   Environment.TickCount count them. */
int GetLastInputInfo(LASTINPUTINFO *plii)
{
    struct timespec ts;
    if (!plii || plii->cbSize != sizeof(LASTINPUTINFO)) { errno = ERROR_INVALID_PARAMETER; return 0; }
    clock_gettime(CLOCK_MONOTONIC_COARSE, &ts);
    plii->dwTime = (uint32_t)(ts.tv_sec * 1000 + ts.tv_nsec / 1000000);
    return 1;
}
