/* Stand-in for the user32 and kernel32 functions that Module1_PrintSet declares, for running
   off Windows, where those DLLs are not to be had. There are no Win32 windows here: the hook is
   taken and released but never fired, so a message box shows without being moved. Built by
   src/Analog1.vbproj into libuser32.so and libkernel32.so beside Analog1.exe. */
#define _GNU_SOURCE
#include <string.h>
#include <unistd.h>

typedef struct { int left, top, right, bottom; } RECT;

int GetCurrentThreadId(void) { return gettid(); }
int GetWindowLongA(int hwnd, int index) { return 0; }
int SetWindowsHookExA(int id, void *proc, int module, int thread) { return 1; }
int UnhookWindowsHookEx(int hook) { return 1; }
int FindWindowA(const char *class_name, const char *window_name) { return 0; }
int GetWindowRect(int hwnd, RECT *rect) { memset(rect, 0, sizeof *rect); return 0; }
int SetWindowPos(int hwnd, int after, int x, int y, int cx, int cy, int flags) { return 0; }
