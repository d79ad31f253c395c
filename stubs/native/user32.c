/* Stand-in for user32.dll's GetAsyncKeyState and SetProcessDPIAware (Windows only).
 * GetAsyncKeyState reads the X server's keyboard and pointer state (XQueryKeymap,
 * XQueryPointer) and sets the high bit (0x8000) when the key or button is down now. */
#include <pthread.h>
#include <X11/Xlib.h>
#include <X11/keysym.h>

#define WINAPI __attribute__((visibility("default")))

static Display *g_dpy;
static int g_tried;
static pthread_mutex_t g_lock = PTHREAD_MUTEX_INITIALIZER;

/* Windows virtual-key code to X keysyms (two for keys with a left and a right one). */
static void keysyms(int vk, KeySym ks[2])
{
    ks[0] = ks[1] = NoSymbol;
    if (vk >= 'A' && vk <= 'Z') { ks[0] = XK_a + (vk - 'A'); return; }
    if (vk >= '0' && vk <= '9') { ks[0] = XK_0 + (vk - '0'); return; }
    if (vk >= 0x60 && vk <= 0x69) { ks[0] = XK_KP_0 + (vk - 0x60); ks[1] = (KeySym[]){XK_KP_Insert, XK_KP_End,
        XK_KP_Down, XK_KP_Next, XK_KP_Left, XK_KP_Begin, XK_KP_Right, XK_KP_Home, XK_KP_Up, XK_KP_Prior}[vk - 0x60]; return; }
    if (vk >= 0x70 && vk <= 0x87) { ks[0] = XK_F1 + (vk - 0x70); return; }
    switch (vk) {
    case 0x08: ks[0] = XK_BackSpace; break;
    case 0x09: ks[0] = XK_Tab; break;
    case 0x0D: ks[0] = XK_Return; ks[1] = XK_KP_Enter; break;
    case 0x10: ks[0] = XK_Shift_L; ks[1] = XK_Shift_R; break;
    case 0x11: ks[0] = XK_Control_L; ks[1] = XK_Control_R; break;
    case 0x12: ks[0] = XK_Alt_L; ks[1] = XK_Alt_R; break;
    case 0x13: ks[0] = XK_Pause; break;
    case 0x14: ks[0] = XK_Caps_Lock; break;
    case 0x1B: ks[0] = XK_Escape; break;
    case 0x20: ks[0] = XK_space; break;
    case 0x21: ks[0] = XK_Prior; break;
    case 0x22: ks[0] = XK_Next; break;
    case 0x23: ks[0] = XK_End; break;
    case 0x24: ks[0] = XK_Home; break;
    case 0x25: ks[0] = XK_Left; break;
    case 0x26: ks[0] = XK_Up; break;
    case 0x27: ks[0] = XK_Right; break;
    case 0x28: ks[0] = XK_Down; break;
    case 0x2D: ks[0] = XK_Insert; break;
    case 0x2E: ks[0] = XK_Delete; break;
    case 0x6A: ks[0] = XK_KP_Multiply; break;
    case 0x6B: ks[0] = XK_KP_Add; break;
    case 0x6D: ks[0] = XK_KP_Subtract; break;
    case 0x6E: ks[0] = XK_KP_Decimal; ks[1] = XK_KP_Delete; break;
    case 0x6F: ks[0] = XK_KP_Divide; break;
    case 0xA0: ks[0] = XK_Shift_L; break;
    case 0xA1: ks[0] = XK_Shift_R; break;
    case 0xA2: ks[0] = XK_Control_L; break;
    case 0xA3: ks[0] = XK_Control_R; break;
    case 0xA4: ks[0] = XK_Alt_L; break;
    case 0xA5: ks[0] = XK_Alt_R; break;
    case 0xBA: ks[0] = XK_semicolon; break;
    case 0xBB: ks[0] = XK_equal; break;
    case 0xBC: ks[0] = XK_comma; break;
    case 0xBD: ks[0] = XK_minus; break;
    case 0xBE: ks[0] = XK_period; break;
    case 0xBF: ks[0] = XK_slash; break;
    case 0xC0: ks[0] = XK_grave; break;
    case 0xDB: ks[0] = XK_bracketleft; break;
    case 0xDC: ks[0] = XK_backslash; break;
    case 0xDD: ks[0] = XK_bracketright; break;
    case 0xDE: ks[0] = XK_apostrophe; break;
    }
}

WINAPI unsigned short GetAsyncKeyState(int vk)
{
    int down = 0;
    pthread_mutex_lock(&g_lock);
    if (!g_dpy && !g_tried) { g_tried = 1; g_dpy = XOpenDisplay(NULL); }
    if (g_dpy) {
        if (vk == 0x01 || vk == 0x02 || vk == 0x04) {
            Window root, child;
            int rx, ry, wx, wy;
            unsigned int mask = 0;
            XQueryPointer(g_dpy, DefaultRootWindow(g_dpy), &root, &child, &rx, &ry, &wx, &wy, &mask);
            down = (mask & (vk == 0x01 ? Button1Mask : vk == 0x02 ? Button3Mask : Button2Mask)) != 0;
        } else {
            char keys[32];
            KeySym ks[2];
            keysyms(vk, ks);
            XQueryKeymap(g_dpy, keys);
            for (int i = 0; i < 2 && !down; i++) {
                KeyCode kc = ks[i] == NoSymbol ? 0 : XKeysymToKeycode(g_dpy, ks[i]);
                down = kc && (keys[kc / 8] & (1 << (kc % 8)));
            }
        }
    }
    pthread_mutex_unlock(&g_lock);
    return down ? 0x8000 : 0;
}

/* X has no per-process DPI virtualisation to switch off: the process is already DPI aware. */
WINAPI int SetProcessDPIAware(void) { return 1; }
