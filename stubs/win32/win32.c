/* Stand-in for the Windows DLLs that turboExecutive calls (User32, shell32, wininet).
 * Built with gcc into libUser32.so, libshell32.so and libwininet.so beside the exe, where
 * Mono looks for <name>.dll. Each call answers as Windows does when it succeeds;
 * ShellExecuteA prints what it would open instead of opening it, and DeleteUrlCacheEntryA
 * prints the url whose cache entry it would delete. */
#include <stdio.h>

int SetForegroundWindow(int hWnd) { return 1; }

int DeleteUrlCacheEntryA(const char *url)
{
    printf("DeleteUrlCacheEntry: %s\n", url ? url : "");
    fflush(stdout);
    return 1;
}

int ShellExecuteA(int hwnd, const char *operation, const char *file, const char *parameters,
                  const char *directory, int showCmd)
{
    printf("ShellExecute: %s %s\n", operation ? operation : "", file ? file : "");
    fflush(stdout);
    return 42; /* greater than 32: success */
}
