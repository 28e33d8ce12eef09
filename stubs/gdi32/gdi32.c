/* Stand-in for Windows gdi32's GetDeviceCaps alone, for running PelneLio under Mono on X11.
   Answers LOGPIXELSX (88) and LOGPIXELSY (90) with the dots per inch of the X display the
   program runs on, 96 when there is no display; any other index gets 0. */
#include <X11/Xlib.h>

#define LOGPIXELSX 88
#define LOGPIXELSY 90

int GetDeviceCaps(void *hdc, int index)
{
    Display *dpy;
    int scr, px, mm, dpi = 96;
    (void)hdc;
    if (index != LOGPIXELSX && index != LOGPIXELSY)
        return 0;
    dpy = XOpenDisplay(NULL);
    if (dpy == NULL)
        return dpi;
    scr = DefaultScreen(dpy);
    px = index == LOGPIXELSX ? DisplayWidth(dpy, scr) : DisplayHeight(dpy, scr);
    mm = index == LOGPIXELSX ? DisplayWidthMM(dpy, scr) : DisplayHeightMM(dpy, scr);
    if (mm > 0)
        dpi = (int)(px * 25.4 / mm + 0.5);
    XCloseDisplay(dpy);
    return dpi;
}
