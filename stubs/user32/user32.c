/* Stand-in for the one function of Windows' user32.dll that MultiSelectTreeView calls.
   GetKeyState answers from the X server's keyboard state (XQueryKeymap) for VK_SHIFT (16)
   and VK_CONTROL (17): the high bit set (a negative value) while the left or right key is
   down, 0 otherwise and for any other key. Built as libuser32.so, found by Mono through
   LD_LIBRARY_PATH. */
#include <X11/Xlib.h>
#include <X11/keysym.h>

static Display *display;

static int is_down(const char keys[32], KeySym sym)
{
    KeyCode code = XKeysymToKeycode(display, sym);
    return code != 0 && (keys[code / 8] & (1 << (code % 8)));
}

int GetKeyState(int nVirtKey)
{
    char keys[32];
    KeySym left, right;

    if (nVirtKey == 16) { left = XK_Shift_L; right = XK_Shift_R; }
    else if (nVirtKey == 17) { left = XK_Control_L; right = XK_Control_R; }
    else return 0;
    if (display == NULL && (display = XOpenDisplay(NULL)) == NULL) return 0;
    XQueryKeymap(display, keys);
    return is_down(keys, left) || is_down(keys, right) ? (short)0x8000 : 0;
}
