/*
 * Stand-in for user32.dll's SendInput and DestroyIcon, which do not exist off Windows.
 * Built into libuser32.so, which Mono loads for DllImport("user32.dll").
 * SendInput replays mouse INPUTs (relative moves, right button down and up) on the X display
 * through the XTest extension and returns the number of inputs sent.
 * DestroyIcon frees an icon handle from Mono's Bitmap.GetHicon, which is a libgdiplus image.
 */
#include <stdint.h>
#include <X11/Xlib.h>
#include <X11/extensions/XTest.h>

int GdipDisposeImage(void *image);

#define INPUT_MOUSE 0
#define MOUSEEVENTF_MOVE 0x0001
#define MOUSEEVENTF_RIGHTDOWN 0x0008
#define MOUSEEVENTF_RIGHTUP 0x0010

typedef struct {
    int32_t dx, dy;
    uint32_t mouseData, dwFlags, time;
    uintptr_t dwExtraInfo;
} MOUSEINPUT;

typedef struct {
    uint32_t type;
    MOUSEINPUT mi;
} INPUT;

unsigned int SendInput(unsigned int count, const INPUT *inputs, int size)
{
    unsigned int sent = 0;
    Display *display;

    if (size != (int)sizeof(INPUT) || !(display = XOpenDisplay(NULL)))
        return 0;
    for (; sent < count && inputs[sent].type == INPUT_MOUSE; sent++) {
        const MOUSEINPUT *mi = &inputs[sent].mi;
        if (mi->dwFlags & MOUSEEVENTF_MOVE)
            XTestFakeRelativeMotionEvent(display, mi->dx, mi->dy, CurrentTime);
        if (mi->dwFlags & MOUSEEVENTF_RIGHTDOWN)
            XTestFakeButtonEvent(display, 3, True, CurrentTime);
        if (mi->dwFlags & MOUSEEVENTF_RIGHTUP)
            XTestFakeButtonEvent(display, 3, False, CurrentTime);
    }
    XSync(display, False);
    XCloseDisplay(display);
    return sent;
}

int DestroyIcon(void *icon)
{
    return GdipDisposeImage(icon) == 0;
}
