/* Stand-in for the two Windows DLL entry points that General.Main calls
 * (kernel32.dll GetConsoleWindow, user32.dll ShowWindow), for Mono on Linux.
 * App.config maps both DLLs here with <dllmap>. There is no console window to
 * hide: GetConsoleWindow answers NULL and ShowWindow answers 0, as Windows does
 * when a process has no console window. */
#include <stddef.h>

void *GetConsoleWindow(void) { return NULL; }

int ShowWindow(void *hwnd, int nCmdShow) { (void)hwnd; (void)nCmdShow; return 0; }
