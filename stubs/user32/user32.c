/* Stand-in for the Windows user32.dll (window manager) functions the programs call: there is no
   Windows desktop here. Windows are handled by Mono's Windows Forms on X11. The calls that find,
   measure, move, activate or describe a window do so on this desktop's X windows through Xlib
   (a connection of their own); the others act on no window and no message reaches another
   program.

   A window handle (HWND) here is an X window id. Mono's Control.Handle is the X window of the
   control's client area; a form's client window sits in the X window that carries its title and
   that the window manager frames. FindWindow hands back that titled window, and every call here
   takes either: a window whose parent is a top-level window stands for that window. */
#include <dlfcn.h>
#include <errno.h>
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <X11/Xatom.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>

#define ERROR_INVALID_WINDOW_HANDLE 1400
#define GWL_STYLE (-16)
#define WS_CHILD 0x40000000
#define WS_VISIBLE 0x10000000

typedef struct
{
    int left, top, right, bottom;
} RECT;

static pthread_mutex_t x_lock = PTHREAD_MUTEX_INITIALIZER;
static Display *x_display;
static int x_failed;
static int (*x_previous_handler)(Display *, XErrorEvent *);

/* X errors on this connection (a window gone meanwhile) mark the call failed; the program's own
   connection keeps its handler. */
static int x_error(Display *display, XErrorEvent *event)
{
    if (display == x_display)
    {
        x_failed = 1;
        return 0;
    }
    return x_previous_handler != NULL ? x_previous_handler(display, event) : 0;
}

/* Takes the lock and the connection to the desktop (DISPLAY); NULL (unlocked) when there is none. */
static Display *x_open(void)
{
    pthread_mutex_lock(&x_lock);
    if (x_display == NULL)
        x_display = XOpenDisplay(NULL);
    if (x_display == NULL)
    {
        pthread_mutex_unlock(&x_lock);
        return NULL;
    }
    int (*handler)(Display *, XErrorEvent *) = XSetErrorHandler(x_error);
    if (handler != x_error)
        x_previous_handler = handler;
    x_failed = 0;
    return x_display;
}

/* Sends what the call asked, releases the connection; 0 when an X error came meanwhile. */
static int x_close(void)
{
    XSync(x_display, False);
    int ok = !x_failed;
    pthread_mutex_unlock(&x_lock);
    return ok;
}

static int has_property(Display *d, Window w, const char *name)
{
    Atom type;
    int format;
    unsigned long count, after;
    unsigned char *data = NULL;
    int found = XGetWindowProperty(d, w, XInternAtom(d, name, False), 0, 0, False, AnyPropertyType,
                                   &type, &format, &count, &after, &data) == Success && type != None;
    if (data != NULL)
        XFree(data);
    return found && !x_failed;
}

/* The 32-bit values of a window property (CARDINAL): how many were read into values. */
static int cardinals(Display *d, Window w, const char *name, long *values, int wanted)
{
    Atom type;
    int format, read = 0;
    unsigned long count, after;
    unsigned char *data = NULL;
    if (XGetWindowProperty(d, w, XInternAtom(d, name, False), 0, wanted, False, XA_CARDINAL,
                           &type, &format, &count, &after, &data) == Success && format == 32)
        for (; read < (int)count && read < wanted; read++)
            values[read] = ((long *)data)[read];
    if (data != NULL)
        XFree(data);
    return read;
}

static Window parent_of(Display *d, Window w)
{
    Window root, parent = None, *children = NULL;
    unsigned int count;
    if (XQueryTree(d, w, &root, &parent, &children, &count) && children != NULL)
        XFree(children);
    return parent;
}

/* The top-level window a handle stands for: a window the window manager looks after (WM_STATE)
   or, with none running, a child of the desktop's root, also when the handle is that window's
   client area (a form's Control.Handle); any other window stands for itself. */
static Window top_level(Display *d, Window w)
{
    if (has_property(d, w, "WM_STATE"))
        return w;
    Window parent = parent_of(d, w);
    if (parent != None && parent != DefaultRootWindow(d)
        && (has_property(d, parent, "WM_STATE") || parent_of(d, parent) == DefaultRootWindow(d)))
        return parent;
    return w;
}

/* The first window under w (w itself first) that the window manager looks after, or None. */
static Window client_below(Display *d, Window w)
{
    Window root, parent, *children = NULL, found = None;
    unsigned int count;
    if (has_property(d, w, "WM_STATE"))
        return w;
    if (!XQueryTree(d, w, &root, &parent, &children, &count))
        return None;
    for (unsigned int i = 0; i < count && found == None; i++)
        found = client_below(d, children[i]);
    if (children != NULL)
        XFree(children);
    return found;
}

/* The window's title as UTF-8 (_NET_WM_NAME, else WM_NAME); "" for none. Freed by the caller. */
static char *title_of(Display *d, Window w)
{
    Atom type;
    int format;
    unsigned long count, after;
    unsigned char *data = NULL;
    char *name = NULL;
    if (XGetWindowProperty(d, w, XInternAtom(d, "_NET_WM_NAME", False), 0, 1024, False,
                           XInternAtom(d, "UTF8_STRING", False), &type, &format, &count, &after, &data) == Success
        && data != NULL && format == 8)
        name = strdup((char *)data);
    if (data != NULL)
        XFree(data);
    if (name == NULL && XFetchName(d, w, (char **)&data) && data != NULL)
    {
        name = strdup((char *)data);
        XFree(data);
    }
    return name != NULL ? name : strdup("");
}

static int matches(Display *d, Window w, const char *className, const char *windowName)
{
    int match = 1;
    if (windowName != NULL)
    {
        char *title = title_of(d, w);
        match = strcmp(title, windowName) == 0;
        free(title);
    }
    if (match && className != NULL)
    {
        XClassHint hint = {NULL, NULL};
        match = XGetClassHint(d, w, &hint) && hint.res_class != NULL && strcmp(hint.res_class, className) == 0;
        if (hint.res_name != NULL)
            XFree(hint.res_name);
        if (hint.res_class != NULL)
            XFree(hint.res_class);
    }
    return match && !x_failed;
}

/* Whether the window is on the desktop: one the window manager shows (normal or minimized) or an
   unmanaged one that is mapped. Mono makes a form's window before it places and maps it, so a
   form counts from the moment it is shown. */
static int on_desktop(Display *d, Window w, int managed)
{
    XWindowAttributes attributes;
    Atom type;
    int format, shown = 0;
    unsigned long count, after;
    unsigned char *data = NULL;
    if (!managed)
        return XGetWindowAttributes(d, w, &attributes) && attributes.map_state == IsViewable && !x_failed;
    Atom wm_state = XInternAtom(d, "WM_STATE", False);
    if (XGetWindowProperty(d, w, wm_state, 0, 1, False, wm_state, &type, &format, &count, &after, &data) == Success
        && data != NULL && format == 32 && count == 1)
        shown = ((long *)data)[0] == NormalState || ((long *)data)[0] == IconicState;
    if (data != NULL)
        XFree(data);
    return shown && !x_failed;
}

/* The top-level window with the class and title (NULL matches any) on the desktop, the topmost
   first: a window the window manager looks after (found in its frame), or an unmanaged one;
   0 when there is none. */
void *FindWindow(const char *lpClassName, const char *lpWindowName)
{
    Display *d = x_open();
    Window root, parent, *children = NULL, found = None;
    unsigned int count;
    if (d == NULL)
        return NULL;
    if (XQueryTree(d, DefaultRootWindow(d), &root, &parent, &children, &count))
        for (unsigned int i = count; i-- > 0 && found == None;)
        {
            Window client = client_below(d, children[i]), candidate = client != None ? client : children[i];
            x_failed = 0;
            if (on_desktop(d, candidate, client != None) && matches(d, candidate, lpClassName, lpWindowName))
                found = candidate;
            x_failed = 0;
        }
    if (children != NULL)
        XFree(children);
    x_close();
    return (void *)found;
}

/* The frame the window manager draws around a top-level window: left, right, top, bottom. */
static void frame_of(Display *d, Window w, long extents[4])
{
    memset(extents, 0, 4 * sizeof *extents);
    if (has_property(d, w, "WM_STATE") && cardinals(d, w, "_NET_FRAME_EXTENTS", extents, 4) < 4)
        memset(extents, 0, 4 * sizeof *extents);
}

/* The window's outer rectangle in screen coordinates, with the frame of a top-level window. */
int GetWindowRect(void *hWnd, RECT *lpRect)
{
    Display *d = x_open();
    XWindowAttributes attributes;
    Window child;
    int x, y, ok = 0;
    long frame[4];
    if (d == NULL)
        return 0;
    Window w = top_level(d, (Window)hWnd);
    if (!x_failed && XGetWindowAttributes(d, w, &attributes) && !x_failed
        && XTranslateCoordinates(d, w, DefaultRootWindow(d), 0, 0, &x, &y, &child) && !x_failed)
    {
        frame_of(d, w, frame);
        lpRect->left = x - attributes.border_width - (int)frame[0];
        lpRect->top = y - attributes.border_width - (int)frame[2];
        lpRect->right = x + attributes.width + attributes.border_width + (int)frame[1];
        lpRect->bottom = y + attributes.height + attributes.border_width + (int)frame[3];
        ok = 1;
    }
    x_close();
    errno = ok ? 0 : ERROR_INVALID_WINDOW_HANDLE;
    return ok;
}

/* Moves and sizes the window: a top-level window by its outer rectangle on the screen (the window
   manager places the frame there), a child window in its parent. X redraws what is uncovered, so
   bRepaint needs nothing more. */
int MoveWindow(void *hWnd, int X, int Y, int nWidth, int nHeight, int bRepaint)
{
    Display *d = x_open();
    XWindowAttributes attributes;
    XSizeHints hints;
    long frame[4], supplied;
    int ok = 0;
    if (d == NULL)
        return 0;
    Window w = top_level(d, (Window)hWnd);
    if (!x_failed && XGetWindowAttributes(d, w, &attributes) && !x_failed)
    {
        frame_of(d, w, frame);
        nWidth -= (int)(frame[0] + frame[1]);
        nHeight -= (int)(frame[2] + frame[3]);
        /* a window placed by its own origin (static gravity) goes inside the frame */
        if (XGetWMNormalHints(d, w, &hints, &supplied) && (hints.flags & PWinGravity) && hints.win_gravity == StaticGravity)
        {
            X += (int)frame[0];
            Y += (int)frame[2];
        }
        XMoveResizeWindow(d, w, X, Y, nWidth > 0 ? nWidth : 1, nHeight > 0 ? nHeight : 1);
        ok = 1;
    }
    ok = x_close() && ok;
    errno = ok ? 0 : ERROR_INVALID_WINDOW_HANDLE;
    return ok;
}

/* Asks the window manager to activate the window's top-level window (_NET_ACTIVE_WINDOW, as an
   application asks) and raises it. */
int SetForegroundWindow(void *hWnd)
{
    Display *d = x_open();
    XWindowAttributes attributes;
    int ok = 0;
    if (d == NULL)
        return 0;
    Window w = top_level(d, (Window)hWnd);
    if (!x_failed && XGetWindowAttributes(d, w, &attributes) && !x_failed)
    {
        XEvent event;
        memset(&event, 0, sizeof event);
        event.xclient.type = ClientMessage;
        event.xclient.window = w;
        event.xclient.message_type = XInternAtom(d, "_NET_ACTIVE_WINDOW", False);
        event.xclient.format = 32;
        event.xclient.data.l[0] = 1;
        event.xclient.data.l[1] = CurrentTime;
        XSendEvent(d, DefaultRootWindow(d), False, SubstructureRedirectMask | SubstructureNotifyMask, &event);
        XRaiseWindow(d, w);
        ok = 1;
    }
    return x_close() && ok;
}

/* The values set by SetWindowLong, by window and index. */
typedef struct
{
    Window window;
    int index;
    int value;
} window_long;

static window_long *longs;
static size_t long_count;

static window_long *find_long(Window w, int nIndex)
{
    for (size_t i = 0; i < long_count; i++)
        if (longs[i].window == w && longs[i].index == nIndex)
            return &longs[i];
    return NULL;
}

/* The value of the window's index: what SetWindowLong set; else for the style, what X tells of the
   window (shown, a child window); 0 for the rest. An unknown window gives 0 with
   ERROR_INVALID_WINDOW_HANDLE. Called with the lock held. */
static int window_long_of(Display *d, Window w, int nIndex, int *valid)
{
    XWindowAttributes attributes;
    window_long *set;
    int value = 0;
    *valid = XGetWindowAttributes(d, w, &attributes) && !x_failed;
    if (!*valid)
        return 0;
    if ((set = find_long(w, nIndex)) != NULL)
        return set->value;
    if (nIndex == GWL_STYLE)
    {
        if (attributes.map_state == IsViewable)
            value |= WS_VISIBLE;
        if (top_level(d, w) == w && !has_property(d, w, "WM_STATE") && parent_of(d, w) != DefaultRootWindow(d))
            value |= WS_CHILD;
    }
    return value;
}

int GetWindowLong(void *hWnd, int nIndex)
{
    Display *d = x_open();
    int valid = 0, value;
    if (d == NULL)
    {
        errno = ERROR_INVALID_WINDOW_HANDLE;
        return 0;
    }
    value = window_long_of(d, (Window)hWnd, nIndex, &valid);
    x_close();
    errno = valid ? 0 : ERROR_INVALID_WINDOW_HANDLE;
    return value;
}

/* Keeps the value for later calls and gives the previous one. Mono's controls don't read these
   values, so a style set here (e.g. ES_NUMBER) changes nothing the control does. */
int SetWindowLong(void *hWnd, int nIndex, int dwNewLong)
{
    Display *d = x_open();
    int valid = 0, previous;
    window_long *set;
    if (d == NULL)
    {
        errno = ERROR_INVALID_WINDOW_HANDLE;
        return 0;
    }
    previous = window_long_of(d, (Window)hWnd, nIndex, &valid);
    if (valid && (set = find_long((Window)hWnd, nIndex)) != NULL)
        set->value = dwNewLong;
    else if (valid)
    {
        window_long *grown = realloc(longs, (long_count + 1) * sizeof *longs);
        if (grown != NULL)
        {
            longs = grown;
            longs[long_count++] = (window_long){(Window)hWnd, nIndex, dwNewLong};
        }
    }
    x_close();
    errno = valid ? 0 : ERROR_INVALID_WINDOW_HANDLE;
    return previous;
}

/* X has no clipboard that a window opens and holds (the owner only answers requests), so no
   window has it open: the null handle, as Windows answers then. */
void *GetOpenClipboardWindow(void) { return NULL; }

/* No shell desktop window: the null handle. */
void *GetShellWindow(void) { return NULL; }

/* Nothing is re-parented: no previous parent. */
void *SetParent(void *hWndChild, void *hWndNewParent) { return NULL; }

/* The window's visibility is not changed: it was not visible before. */
int ShowWindow(void *hWnd, int nCmdShow) { return 0; }

/* A message id in the range of registered messages (0xC000-0xFFFF); the same text gives the same
   id in every process. */
int RegisterWindowMessage(const char *message)
{
    unsigned int hash = 5381;
    for (; message != NULL && *message != '\0'; message++)
        hash = hash * 33 + (unsigned char)*message;
    return 0xC000 + (int)(hash % 0x4000);
}

/* No window receives posted messages here: the post fails. */
int PostMessage(void *hWnd, int msg, void *wParam, void *lParam) { return 0; }

/* Sends a message to the window and gives its window procedure's answer. No window procedure of
   a native control runs here: the program's windows are Mono's, whose procedures are managed
   and take no messages through user32, and X has no controls of its own (a tree view's
   TVM_SETITEM finds no item to change). A message gets the default processing's answer, 0. */
intptr_t SendMessage(void *hWnd, unsigned int Msg, uintptr_t wParam, intptr_t lParam) { return 0; }

/* The thread's message queue. Windows and their input are Mono's (its own queue, fed by its own X
   connection), so no message reaches this queue: there is none to take (0). */
int PeekMessageA(void *lpMsg, void *hWnd, unsigned int wMsgFilterMin, unsigned int wMsgFilterMax, unsigned int wRemoveMsg) { return 0; }

/* Key messages become character messages on Windows; no key message reaches this queue, so
   nothing is translated: 0. */
int TranslateMessage(const void *lpMsg) { return 0; }

/* Hands the message to its window's procedure and gives its answer; no window procedure runs
   here: 0. */
intptr_t DispatchMessageA(const void *lpMsg) { return 0; }

/* Frees an icon handle. The icons handed out here (the shell32 stand-in's) are libgdiplus images:
   the image is disposed. Nonzero when it was. */
int DestroyIcon(void *hIcon)
{
    void *gdiplus = dlopen("libgdiplus.so.0", RTLD_LAZY);
    if (gdiplus == NULL || hIcon == NULL)
        return 0;
    int (*dispose)(void *) = (int (*)(void *))dlsym(gdiplus, "GdipDisposeImage");
    return dispose != NULL && dispose(hIcon) == 0;
}
