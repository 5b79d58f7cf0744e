/* Stand-in for the Windows user32 calls that the Save As dialog's hook makes. Each dialog control
 * is a handle equal to its id; the stand-in keeps every control's check and enabled state, and
 * writes the text set on a control (the size estimate) to standard output. */
#include <stdio.h>

#define MAX_CONTROLS 4096
#define BM_GETCHECK 0xF0
#define BM_SETCHECK 0xF1

static int checked[MAX_CONTROLS];
static int disabled[MAX_CONTROLS];

static int valid(int h) { return h > 0 && h < MAX_CONTROLS; }

int GetDlgItem(int dialog, int id)
{
    (void)dialog;
    return valid(id) ? id : 0;
}

int SendMessageA(int hwnd, int msg, int wparam, const char *lparam)
{
    (void)lparam;
    if (!valid(hwnd)) return 0;
    if (msg == BM_SETCHECK) checked[hwnd] = wparam;
    else if (msg == BM_GETCHECK) return checked[hwnd];
    return 0;
}

/* returns nonzero when the window was disabled before */
int EnableWindow(int hwnd, int enable)
{
    int was;
    if (!valid(hwnd)) return 0;
    was = disabled[hwnd];
    disabled[hwnd] = !enable;
    return was;
}

int IsWindowEnabled(int hwnd)
{
    return valid(hwnd) && !disabled[hwnd];
}

int SetWindowTextA(int hwnd, const char *text)
{
    if (!valid(hwnd)) return 0;
    printf("%s\n", text ? text : "");
    fflush(stdout);
    return 1;
}
