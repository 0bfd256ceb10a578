/*
 * Stand-in for Windows' user32.dll (stubs/user32): Mono loads libuser32.so from beside the
 * assemblies. Only the four calls the code imports: HideCaret, GetScrollPos, SetScrollPos and
 * PostMessageA. Scroll positions are kept per window and bar; there is no caret to hide and no
 * Win32 message queue to post to, so those two only report success.
 */
#include <stdint.h>

#define MAX_POSITIONS 64

static struct { intptr_t hwnd; int bar; int pos; } positions[MAX_POSITIONS];
static int count;

int HideCaret(intptr_t hwnd) { return hwnd != 0; }

int GetScrollPos(intptr_t hwnd, int bar)
{
    for (int i = 0; i < count; i++)
        if (positions[i].hwnd == hwnd && positions[i].bar == bar)
            return positions[i].pos;
    return 0;
}

int SetScrollPos(intptr_t hwnd, int bar, int pos, int redraw)
{
    (void)redraw;
    for (int i = 0; i < count; i++)
        if (positions[i].hwnd == hwnd && positions[i].bar == bar) {
            int old = positions[i].pos;
            positions[i].pos = pos;
            return old;
        }
    if (count < MAX_POSITIONS) {
        positions[count].hwnd = hwnd;
        positions[count].bar = bar;
        positions[count].pos = pos;
        count++;
    }
    return 0;
}

int PostMessageA(intptr_t hwnd, int msg, int wparam, int lparam)
{
    (void)msg; (void)wparam; (void)lparam;
    return hwnd != 0;
}
