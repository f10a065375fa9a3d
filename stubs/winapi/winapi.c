/* Stand-in for the Windows DLL entries that the Visual Basic code calls (winmm, kernel32, user32),
 * mapped to this library with Mono <dllmap> entries. It is C only because a native entry point
 * cannot be written in Visual Basic. Each entry does the plain thing that Linux allows. */
#include <stdio.h>
#include <string.h>
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <X11/keysym.h>
#include <X11/extensions/XTest.h>

static Display *display;

static Display *get_display(void)
{
    if (!display)
        display = XOpenDisplay(NULL);
    return display;
}

/* There is no sound device here: the MCI command is printed. */
int mciSendStringA(const char *command, char *ret, int ret_length, int callback)
{
    fprintf(stderr, "MCI: %s\n", command);
    fflush(stderr);
    return 0;
}

/* Linux has no short names: the long path is the short one. */
int GetShortPathNameA(const char *long_path, char *short_path, int length)
{
    int n = (int)strlen(long_path);
    if (n >= length)
        return 0;
    memcpy(short_path, long_path, n + 1);
    return n;
}

static int title_equals(Display *d, Window w, const char *title)
{
    int equal = 0;
    char *name = NULL;
    Atom type, utf8 = XInternAtom(d, "UTF8_STRING", False);
    int format;
    unsigned long count, rest;
    unsigned char *data = NULL;
    if (XGetWindowProperty(d, w, XInternAtom(d, "_NET_WM_NAME", False), 0, 1024, False, utf8,
                           &type, &format, &count, &rest, &data) == Success && data) {
        equal = strcmp((char *)data, title) == 0;
        XFree(data);
    }
    if (!equal && XFetchName(d, w, &name) && name) {
        equal = strcmp(name, title) == 0;
        XFree(name);
    }
    return equal;
}

/* Windows gives dialog boxes, a message box among them, the window class "#32770". X11 has no
 * such class: here a dialog box is a modal window. */
static int is_dialog(Display *d, Window w)
{
    int dialog = 0, format;
    Atom type, modal = XInternAtom(d, "_NET_WM_STATE_MODAL", False);
    unsigned long count, rest, i;
    unsigned char *data = NULL;
    if (XGetWindowProperty(d, w, XInternAtom(d, "_NET_WM_STATE", False), 0, 64, False, XA_ATOM,
                           &type, &format, &count, &rest, &data) == Success && data) {
        for (i = 0; i < count; i++)
            dialog |= ((Atom *)data)[i] == modal;
        XFree(data);
    }
    return dialog;
}

/* The shown top-level X11 window whose title equals the given title, else 0; with the class
 * "#32770" only a dialog box (other class names are not checked). Mono keeps the X window of a
 * closed form unmapped for a while; that one is not a match. */
int FindWindow(const char *class_name, const char *title)
{
    Display *d = get_display();
    Window root, parent, *children = NULL, found = 0;
    unsigned int count, i;
    if (!d || !title)
        return 0;
    if (XQueryTree(d, DefaultRootWindow(d), &root, &parent, &children, &count)) {
        for (i = 0; i < count && !found; i++) {
            XWindowAttributes attributes;
            if (XGetWindowAttributes(d, children[i], &attributes) && attributes.map_state == IsViewable
                && title_equals(d, children[i], title)
                && (!class_name || strcmp(class_name, "#32770") != 0 || is_dialog(d, children[i])))
                found = children[i];
        }
        if (children)
            XFree(children);
    }
    return (int)found;
}

/* Raises the window and gives it the keyboard focus. */
int SetForegroundWindow(void *window)
{
    Display *d = get_display();
    if (!d || !window)
        return 0;
    XRaiseWindow(d, (Window)window);
    XSetInputFocus(d, (Window)window, RevertToParent, CurrentTime);
    XSync(d, False);
    return 1;
}

/* An XTest key press, or release when flag 2 (KEYEVENTF_KEYUP) is set. The X server generates it
 * 100 ms later, so that it reaches the window's own message loop: the callers run
 * Application.DoEvents at once, which under Mono dispatches a key without dialog-key handling, so
 * Enter would not press the focused button there. */
void keybd_event(unsigned char vk, unsigned char scan, int flags, int extra)
{
    Display *d = get_display();
    KeySym sym;
    switch (vk) {
    case 8: sym = XK_BackSpace; break;
    case 13: sym = XK_Return; break;
    case 37: sym = XK_Left; break;
    case 38: sym = XK_Up; break;
    case 39: sym = XK_Right; break;
    case 40: sym = XK_Down; break;
    default: return;
    }
    if (!d)
        return;
    XTestFakeKeyEvent(d, XKeysymToKeycode(d, sym), (flags & 2) == 0, 100);
    XFlush(d);
}

/* No Windows messages exist here: the message is printed. */
int SendMessage(void *window, int message, int wparam, void *lparam)
{
    fprintf(stderr, "SendMessage: %p %#x %d %p\n", window, message, wparam, lparam);
    fflush(stderr);
    return 0;
}
