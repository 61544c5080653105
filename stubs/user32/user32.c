/* Stands in for user32.dll's GetClipboardSequenceNumber on this machine's X display: the number
   of changes of the CLIPBOARD selection's owner made by any program, seen through XFixes
   selection events on a thread of its own (started by the first call). */
#include <X11/Xlib.h>
#include <X11/extensions/Xfixes.h>
#include <pthread.h>

static volatile unsigned int seq = 0;
static pthread_once_t once = PTHREAD_ONCE_INIT;

static void *watch(void *arg)
{
    Display *d = (Display *)arg;
    int ev, er;
    XEvent e;
    if (!XFixesQueryExtension(d, &ev, &er)) return 0;
    XFixesSelectSelectionInput(d, DefaultRootWindow(d), XInternAtom(d, "CLIPBOARD", False),
        XFixesSetSelectionOwnerNotifyMask | XFixesSelectionWindowDestroyNotifyMask |
        XFixesSelectionClientCloseNotifyMask);
    for (;;) {
        XNextEvent(d, &e);
        if (e.type == ev + XFixesSelectionNotify) __sync_add_and_fetch(&seq, 1);
    }
    return 0;
}

static void start(void)
{
    pthread_t t;
    Display *d = XOpenDisplay(0);
    if (d && pthread_create(&t, 0, watch, d) == 0) pthread_detach(t);
}

unsigned int GetClipboardSequenceNumber(void)
{
    pthread_once(&once, start);
    return seq;
}
