/* Stand-in for shell32.dll's ShellExecuteA, which Show_Order calls to open the order page.
   Mono loads it as libshell32.so from beside gw100.exe. It appends the operation and the file
   it was asked to open to shell32.log beside itself and returns 42, a success value (above 32). */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdio.h>
#include <string.h>

int ShellExecuteA(int hwnd, const char *operation, const char *file, const char *parameters,
                  const char *directory, int show)
{
    Dl_info info;
    char log[4096];
    char *slash;
    FILE *f;

    if (!dladdr((void *)ShellExecuteA, &info) || !info.dli_fname || strlen(info.dli_fname) > 4000)
        return 2;
    strcpy(log, info.dli_fname);
    slash = strrchr(log, '/');
    strcpy(slash ? slash + 1 : log, "shell32.log");
    f = fopen(log, "a");
    if (!f)
        return 2;
    fprintf(f, "%s %s\n", operation ? operation : "", file ? file : "");
    fclose(f);
    return 42;
}
