/*
 * Stand-in for the Windows user32.dll function FindWindowA, which ALTEREL's ExistsWindow calls
 * with no class name. Built as libuser32.so (linked with libX11) by kernel32.targets;
 * ALTEREL.dll.config maps user32.dll to it under Mono.
 *
 * Looks through the top-level windows of the X display named by $DISPLAY (the children of each
 * screen's root window and, for window managers that put a frame around them, the frames'
 * children) for one whose title (_NET_WM_NAME, else WM_NAME) equals lpWindowName without regard to
 * case, as FindWindow compares it. A class name, when given, must equal the window's WM_CLASS
 * name or class. Hidden windows count, as with FindWindow. Returns the X window id, or 0 when
 * there is none or no display can be opened.
 */
#include <X11/Xatom.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define EXPORT __attribute__((visibility("default")))

/* A window can vanish while it is looked at; such errors must not end the program. */
static int ignore_error(Display *d, XErrorEvent *e) { (void)d; (void)e; return 0; }

static int title_matches(Display *d, Window w, const char *title)
{
    Atom net_name = XInternAtom(d, "_NET_WM_NAME", False), utf8 = XInternAtom(d, "UTF8_STRING", False);
    Atom type;
    int format, same = 0;
    unsigned long count, after;
    unsigned char *data = NULL;
    char *name = NULL;
    if (XGetWindowProperty(d, w, net_name, 0, 4096, False, utf8, &type, &format, &count, &after,
                           &data) == Success && data && type == utf8 && format == 8) {
        same = strlen(title) == count && strncasecmp((char *)data, title, count) == 0;
        XFree(data);
        return same;
    }
    if (data) XFree(data);
    if (XFetchName(d, w, &name) && name) {
        same = strcasecmp(name, title) == 0;
        XFree(name);
    }
    return same;
}

static int class_matches(Display *d, Window w, const char *cls)
{
    XClassHint hint = { NULL, NULL };
    int same = 0;
    if (XGetClassHint(d, w, &hint)) {
        same = (hint.res_name && strcasecmp(hint.res_name, cls) == 0)
            || (hint.res_class && strcasecmp(hint.res_class, cls) == 0);
        if (hint.res_name) XFree(hint.res_name);
        if (hint.res_class) XFree(hint.res_class);
    }
    return same;
}

static int matches(Display *d, Window w, const char *cls, const char *title)
{
    return (!title || title_matches(d, w, title)) && (!cls || class_matches(d, w, cls));
}

/* Searches the children of parent, and their children when depth allows. */
static Window search(Display *d, Window parent, const char *cls, const char *title, int depth)
{
    Window root, up, *kids = NULL, found = 0;
    unsigned int n = 0, i;
    if (!XQueryTree(d, parent, &root, &up, &kids, &n)) return 0;
    for (i = 0; i < n && !found; i++)
        if (matches(d, kids[i], cls, title)) found = kids[i];
    for (i = 0; i < n && !found && depth > 1; i++)
        found = search(d, kids[i], cls, title, depth - 1);
    if (kids) XFree(kids);
    return found;
}

EXPORT long FindWindowA(const char *lpClassName, const char *lpWindowName)
{
    Display *d;
    XErrorHandler previous;
    Window found = 0;
    int s;
    d = XOpenDisplay(NULL);
    if (!d) return 0;
    previous = XSetErrorHandler(ignore_error);
    for (s = 0; s < ScreenCount(d) && !found; s++)
        found = search(d, RootWindow(d, s), lpClassName, lpWindowName, 2);
    XSync(d, False);
    XSetErrorHandler(previous);
    XCloseDisplay(d);
    return (long)found;
}
