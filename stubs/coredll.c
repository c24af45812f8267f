/* Stand-in for CoreDll, Windows CE's system library (a device's, not rebuilt here): just the three
   entry points that the program declares. FindWindow finds no window, ShowWindow does nothing,
   and CreateProcess writes to standard error the program and command line that it was asked to
   start, and reports success. */
#include <stdio.h>

void *FindWindow(const char *className, const char *windowName)
{
    return 0;
}

int ShowWindow(void *hwnd, int cmdShow)
{
    return 0;
}

int CreateProcess(const char *imageName, const char *cmdLine, void *processAttributes,
                  void *threadAttributes, int inheritHandles, int creationFlags,
                  void *environment, void *currentDir, unsigned char *startupInfo,
                  void *processInfo)
{
    fprintf(stderr, "CreateProcess: %s %s\n", imageName ? imageName : "",
            cmdLine ? cmdLine : "");
    fflush(stderr);
    return 1;
}
