/* Stand-in for Windows' user32.dll, which Linux lacks: only SetCursorPos, the one call the
   screensaver makes, moving the X pointer on the default display. */
#include <X11/Xlib.h>

int SetCursorPos(int x, int y)
{
    Display *display = XOpenDisplay(NULL);
    if (display == NULL)
        return 0;
    XWarpPointer(display, None, DefaultRootWindow(display), 0, 0, 0, 0, x, y);
    XCloseDisplay(display);
    return 1;
}
