/* A stand-in of user32's GetAsyncKeyState for Mono on X11: reports whether a mouse button is down now
   (VK_LBUTTON 1, VK_RBUTTON 2, VK_MBUTTON 4; 0x8000 when down, else 0), read with XQueryPointer.
   Build: gcc -shared -fPIC -o libuser32.so user32.c -lX11 */
#include <X11/Xlib.h>

short GetAsyncKeyState(int vKey)
{
    static Display *display;
    Window root, child;
    int rootX, rootY, x, y;
    unsigned int mask = 0;
    unsigned int button = vKey == 1 ? Button1Mask : vKey == 2 ? Button3Mask : vKey == 4 ? Button2Mask : 0;
    if (!display && !(display = XOpenDisplay(NULL))) return 0;
    XQueryPointer(display, DefaultRootWindow(display), &root, &child, &rootX, &rootY, &x, &y, &mask);
    return (mask & button) ? (short)0x8000 : 0;
}
