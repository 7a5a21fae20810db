/* Stand-in for the few user32.dll / kernel32.dll calls of PhotoRT that Mono on Linux lacks.
   Mapped by Mono's dllmap in PhotoRT.exe.config; built into the program's output by PhotoRT.vbproj.
   There is no Win32 window manager here: window calls do nothing and say so in their return value;
   the process calls act on the real processes of this machine. */
#include <signal.h>
#include <stdint.h>
#include <sys/types.h>

/* user32 */
int SendMessageA(void *hWnd, int msg, intptr_t wParam, intptr_t lParam) { return 0; }
int ShowWindow(void *hWnd, int nCmdShow) { return 0; }
/* No window has a Win32 owner process here: the id stays 0, as for an invalid handle. */
int GetWindowThreadProcessId(void *hWnd, int *lpdwProcessId) { if (lpdwProcessId) *lpdwProcessId = 0; return 0; }

/* kernel32 */
/* A program started without a console window: the handle is zero. */
void *GetConsoleWindow(void) { return 0; }
/* The handle of a process is its id; zero when it does not exist. */
intptr_t OpenProcess(int access, int inherit, int pid) { return pid > 0 && kill((pid_t)pid, 0) == 0 ? pid : 0; }
int TerminateProcess(intptr_t h, int exitCode) { return kill((pid_t)h, SIGKILL) == 0; }
int CloseHandle(intptr_t h) { return 1; }
