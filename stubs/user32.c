/* Stand-in for the one user32 function that FishFace.cs imports (GetAsyncKeyState), built as
 * libuser32.so. Only VK_ESCAPE is answered: 0x8000 while Escape is down on the X display that
 * DISPLAY names (XQueryKeymap), else 0, also when there is no display. One mutex serializes the
 * display, since every FishFace counter thread calls it. */
#include <pthread.h>
#include <stdint.h>
#include <X11/Xlib.h>
#include <X11/keysym.h>

#define VK_ESCAPE 27

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static Display *dpy;
static int tried;

uint32_t GetAsyncKeyState(uint32_t vKey)
{
	char keys[32];
	KeyCode kc;
	uint32_t rc = 0;

	if (vKey != VK_ESCAPE)
		return 0;
	pthread_mutex_lock(&lock);
	if (!tried) {
		tried = 1;
		dpy = XOpenDisplay(NULL);
	}
	if (dpy) {
		kc = XKeysymToKeycode(dpy, XK_Escape);
		XQueryKeymap(dpy, keys);
		if (kc && (keys[kc / 8] & (1 << (kc % 8))))
			rc = 0x8000;
	}
	pthread_mutex_unlock(&lock);
	return rc;
}
