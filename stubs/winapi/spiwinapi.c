/* Stand-in for the Windows API functions (user32, advapi32, shell32) that the suite calls through
 * Declare/DllImport, for Mono on Linux. Each program's <assembly>.config maps these libraries here
 * (kernel32's RtlMoveMemory goes to libc's memmove). There is no window system shared between
 * processes, no service control manager and no shell here: each function does what can be done. */
#include <stdint.h>
#include <unistd.h>

/* The same string gives the same message number in every process (range 0xC000-0xFFFF). */
int RegisterWindowMessageA(const char *name)
{
    uint32_t h = 2166136261u;
    for (; name && *name; name++)
        h = (h ^ (unsigned char)*name) * 16777619u;
    return 0xC000 + (int)(h % 0x4000);
}

/* A broadcast to top-level windows: no other process's windows can be reached, so it is delivered
 * to none and succeeds, as a broadcast with no listeners does. */
int SendNotifyMessageA(void *hwnd, int msg, int wparam, int lparam) { return 1; }

int MessageBeep(int type)
{
    if (isatty(2)) (void)!write(2, "\a", 1);
    return 1;
}

/* Under mono-service no service control manager waits for the status; the host keeps it. */
int SetServiceStatus(void *handle, void *status) { return 1; }

#define E_NOTIMPL ((int)0x80004001)

/* No shell namespace here: the folder is not found and *ppidl is left as the caller set it. */
int SHGetSpecialFolderLocation(void *hwnd, int folder, void *ppidl) { return E_NOTIMPL; }

/* No shell browse dialog here: the answer is the one for a cancelled dialog. */
void *SHBrowseForFolder(void *info) { return 0; }
void *SHBrowseForFolderW(void *info) { return 0; }
