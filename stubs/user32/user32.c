/* Stand-in for Windows' user32.dll, for Mono on Linux: only FindWindow, the one entry the add-in
 * calls (KeyinCommands.QCQuick and QCLegacy look for an open result window by its title).
 * It walks the X display's window tree and returns the first window whose title (WM_NAME or
 * _NET_WM_NAME) equals windowName, else 0. The class name is not used. */
#include <string.h>
#include <stdint.h>
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <X11/Xutil.h>

static int has_title(Display *d, Window w, const char *title)
{
    int found = 0;
    char *name = NULL;
    if (XFetchName(d, w, &name) && name) {
        found = strcmp(name, title) == 0;
        XFree(name);
    }
    if (!found) {
        Atom type, net_wm_name = XInternAtom(d, "_NET_WM_NAME", False);
        int format;
        unsigned long count, after;
        unsigned char *value = NULL;
        if (XGetWindowProperty(d, w, net_wm_name, 0, 1024, False, AnyPropertyType, &type, &format,
                               &count, &after, &value) == Success && value) {
            found = format == 8 && strlen(title) == count && memcmp(value, title, count) == 0;
            XFree(value);
        }
    }
    return found;
}

static Window search(Display *d, Window w, const char *title)
{
    Window root, parent, *children = NULL, hit = 0;
    unsigned int n, i;
    if (has_title(d, w, title))
        return w;
    if (!XQueryTree(d, w, &root, &parent, &children, &n))
        return 0;
    for (i = 0; i < n && !hit; i++)
        hit = search(d, children[i], title);
    if (children)
        XFree(children);
    return hit;
}

intptr_t FindWindow(const char *className, const char *windowName)
{
    Display *d;
    Window hit;
    (void)className;
    if (!windowName || !(d = XOpenDisplay(NULL)))
        return 0;
    hit = search(d, DefaultRootWindow(d), windowName);
    XCloseDisplay(d);
    return (intptr_t)hit;
}
