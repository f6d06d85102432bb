/* Stand-in for the three user32 functions of Windows' clipboard viewer chain that Form1 calls
 * (SetClipboardViewer, ChangeClipboardChain, SendMessage), for Mono's Windows Forms on X11.
 * It watches the X11 CLIPBOARD selection with XFixes on its own connection and thread, and on
 * each change delivers WM_DRAWCLIPBOARD to the first viewer. Messages reach a control's WndProc
 * as the ClientMessage that Mono's X11 driver reads as a posted message.
 * Built as libuser32.so; the program's config maps "user32" to it. */
#include <X11/Xlib.h>
#include <X11/extensions/Xfixes.h>
#include <pthread.h>
#include <stdint.h>

#define WM_DRAWCLIPBOARD 0x308
#define WM_CHANGECBCHAIN 0x30D

static Display *sender;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static intptr_t first_viewer;
static pthread_t watcher;

int64_t SendMessage(intptr_t hwnd, int32_t msg, intptr_t wparam, intptr_t lparam)
{
    if (hwnd == 0)
        return 0;
    pthread_mutex_lock(&lock);
    if (!sender)
        sender = XOpenDisplay(NULL);
    if (sender) {
        XEvent ev = {0};
        ev.xclient.type = ClientMessage;
        ev.xclient.window = (Window)hwnd;
        ev.xclient.message_type = XInternAtom(sender, "_SWF_PostMessageAtom", False);
        ev.xclient.format = 32;
        ev.xclient.data.l[0] = hwnd;
        ev.xclient.data.l[1] = msg;
        ev.xclient.data.l[2] = wparam;
        ev.xclient.data.l[3] = lparam;
        XSendEvent(sender, (Window)hwnd, False, NoEventMask, &ev);
        XFlush(sender);
    }
    pthread_mutex_unlock(&lock);
    return 0;
}

static void *watch(void *unused)
{
    Display *display = XOpenDisplay(NULL);
    int event_base, error_base;
    XEvent ev;
    if (!display || !XFixesQueryExtension(display, &event_base, &error_base))
        return NULL;
    XFixesSelectSelectionInput(display, DefaultRootWindow(display),
                               XInternAtom(display, "CLIPBOARD", False), XFixesSetSelectionOwnerNotifyMask);
    for (;;) {
        XNextEvent(display, &ev);
        if (ev.type == event_base + XFixesSelectionNotify)
            SendMessage(first_viewer, WM_DRAWCLIPBOARD, 0, 0);
    }
    return NULL;
}

intptr_t SetClipboardViewer(intptr_t hwnd)
{
    intptr_t next = first_viewer;
    if (!watcher)
        pthread_create(&watcher, NULL, watch, NULL);
    first_viewer = hwnd;
    return next;
}

int32_t ChangeClipboardChain(intptr_t hwnd, intptr_t next)
{
    if (first_viewer == hwnd)
        first_viewer = next;
    else
        SendMessage(first_viewer, WM_CHANGECBCHAIN, hwnd, next);
    return 1;
}
