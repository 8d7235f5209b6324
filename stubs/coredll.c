/* Stand-in for the phone OS's coredll.dll, for the four calls Form1 makes; Mono loads it as libcoredll.so.
   keybd_event writes the key to standard output; the window calls do nothing, as the form hides and
   shows itself. */
#include <stdio.h>

void keybd_event(unsigned char vk, unsigned char scan, int flags, int extra)
{
    printf("keybd_event: key 0x%02X %s\n", vk, (flags & 2) ? "up" : "down");
    fflush(stdout);
}

void *GetForegroundWindow(void) { return 0; }
int ShowWindow(int hwnd, int cmd) { return 0; }
int EnableWindow(void *hwnd, int enable) { return 0; }
