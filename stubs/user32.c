/* Stand-in for the two user32.dll calls that WindowsFormHelper declares (Windows can't be had
 * here), doing their work on X11 for Mono's Windows Forms. Mono looks for libuser32.so beside the
 * calling assembly. Under Mono a form's Handle is the X11 id of its client window, and Mono moves
 * that window's parent (its frame), so SetParent moves the frame. Mono reads a top-level form's
 * location on the screen less the frame's _NET_FRAME_EXTENTS: SetParent puts the new parent's
 * origin there, so that the form reads its location in its parent, as a Windows child window does. */
#include <X11/Xlib.h>
#include <X11/Xatom.h>

typedef struct { int Left, Top, Right, Bottom; } RECT;

static Display *display;
static int failed;

static int on_error(Display *d, XErrorEvent *e) { failed = 1; return 0; }

/* Mono's own connection keeps its error handler: ours is set only around our requests. */
static int (*begin(void))(Display *, XErrorEvent *) {
    if (!display) display = XOpenDisplay(NULL);
    failed = 0;
    return XSetErrorHandler(on_error);
}

static int end(int (*old)(Display *, XErrorEvent *)) {
    XSync(display, False);
    XSetErrorHandler(old);
    return !failed;
}

/* The window's rectangle on the screen; 0 for an unknown window. */
int GetWindowRect(int hwnd, RECT *rect) {
    int (*old)(Display *, XErrorEvent *) = begin();
    XWindowAttributes attr;
    Window child;
    int x = 0, y = 0;
    if (!display || !hwnd || !XGetWindowAttributes(display, hwnd, &attr)
        || !XTranslateCoordinates(display, hwnd, attr.root, 0, 0, &x, &y, &child)) {
        if (display) end(old);
        return 0;
    }
    if (!end(old)) return 0;
    rect->Left = x;
    rect->Top = y;
    rect->Right = x + attr.width;
    rect->Bottom = y + attr.height;
    return 1;
}

/* Moves the window's frame into the new parent (the root for 0), where it was; returns the old
 * parent, or 0 when it fails. */
int SetParent(int hWndChild, int hWndNewParent) {
    int (*old)(Display *, XErrorEvent *) = begin();
    Window root, parent, oldParent, frame, *children = NULL;
    unsigned int count;
    XWindowAttributes attr;
    Atom extents;
    long origin[4] = { 0, 0, 0, 0 };
    if (!display || !XQueryTree(display, hWndChild, &root, &parent, &children, &count)) {
        if (display) end(old);
        return 0;
    }
    if (children) XFree(children);
    frame = parent == root ? (Window)hWndChild : parent;
    oldParent = parent;
    if (frame != (Window)hWndChild && XQueryTree(display, frame, &root, &oldParent, &children, &count) && children)
        XFree(children);
    if (XGetWindowAttributes(display, frame, &attr))
        XReparentWindow(display, frame, hWndNewParent ? (Window)hWndNewParent : root, attr.x, attr.y);
    extents = XInternAtom(display, "_NET_FRAME_EXTENTS", False);
    if (hWndNewParent) {
        int x, y;
        Window child;
        XTranslateCoordinates(display, hWndNewParent, root, 0, 0, &x, &y, &child);
        origin[0] = x;
        origin[2] = y;
        XChangeProperty(display, frame, extents, XA_CARDINAL, 32, PropModeReplace, (unsigned char *)origin, 4);
    } else {
        XDeleteProperty(display, frame, extents);
    }
    return end(old) ? (int)oldParent : 0;
}
