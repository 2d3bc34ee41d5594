/* Stand-in for the two Windows API functions that Form1 calls through DllImport:
 * User32.dll MonitorFromPoint and Shcore.dll GetDpiForMonitor. Built as libUser32.so and
 * libShcore.so, the names Mono probes for, and answered from the X display (the screens are
 * Xinerama heads, the DPI is the display's pixels against its millimetres). */
#include <X11/Xlib.h>
#include <X11/extensions/Xinerama.h>
#include <limits.h>
#include <stdint.h>
#include <stdlib.h>

typedef struct { int x, y; } POINT;

#define E_INVALIDARG ((int)0x80070057)

/* The heads of the display, or the whole screen as one head without Xinerama. */
static XineramaScreenInfo *heads(Display *dpy, int *count)
{
    XineramaScreenInfo *info = NULL;
    if (XineramaIsActive(dpy))
        info = XineramaQueryScreens(dpy, count);
    if (info == NULL) {
        info = malloc(sizeof *info);
        info->x_org = 0;
        info->y_org = 0;
        info->width = DisplayWidth(dpy, DefaultScreen(dpy));
        info->height = DisplayHeight(dpy, DefaultScreen(dpy));
        *count = 1;
    }
    return info;
}

static long distance(int v, int lo, int size)
{
    return v < lo ? lo - v : v >= lo + size ? v - (lo + size - 1) : 0;
}

/* The handle is the head's number plus one. A point outside every head takes the nearest,
 * which is what MONITOR_DEFAULTTONEAREST, the flag Form1 passes, asks for. */
void *MonitorFromPoint(POINT pt, unsigned int flags)
{
    Display *dpy = XOpenDisplay(NULL);
    int count, i, best = 0;
    long best_distance = LONG_MAX;
    XineramaScreenInfo *info;
    (void)flags;
    if (dpy == NULL)
        return NULL;
    info = heads(dpy, &count);
    for (i = 0; i < count; i++) {
        long dx = distance(pt.x, info[i].x_org, info[i].width);
        long dy = distance(pt.y, info[i].y_org, info[i].height);
        if (dx * dx + dy * dy < best_distance) {
            best_distance = dx * dx + dy * dy;
            best = i;
        }
    }
    XFree(info);
    XCloseDisplay(dpy);
    return (void *)(intptr_t)(best + 1);
}

int GetDpiForMonitor(void *hmonitor, int dpiType, unsigned int *dpiX, unsigned int *dpiY)
{
    Display *dpy = XOpenDisplay(NULL);
    int count, screen;
    (void)dpiType;
    if (dpy == NULL)
        return E_INVALIDARG;
    XFree(heads(dpy, &count));
    if ((intptr_t)hmonitor < 1 || (intptr_t)hmonitor > count) {
        XCloseDisplay(dpy);
        return E_INVALIDARG;
    }
    screen = DefaultScreen(dpy);
    *dpiX = (unsigned int)(DisplayWidth(dpy, screen) * 25.4 / DisplayWidthMM(dpy, screen) + 0.5);
    *dpiY = (unsigned int)(DisplayHeight(dpy, screen) * 25.4 / DisplayHeightMM(dpy, screen) + 0.5);
    XCloseDisplay(dpy);
    return 0;
}
