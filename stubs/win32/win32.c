/*
 * Stand-in for the Windows system DLLs kernel32.dll and user32.dll under Mono, for the
 * entry points the program calls through its Declare statements (ZalreRo/modPlots.vb):
 *   kernel32: GetTempPathA, GetTempFileNameA   (real work: temp folder, unique temp file)
 *   user32:   GetKeyState                      (no key state is to be had: nothing pressed)
 * Built by win32.targets with gcc into libwin32stub.so; the assembly's .config maps
 * kernel32/user32 to it with <dllmap>.
 */
#include <errno.h>
#include <fcntl.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

/* Writes the temp folder, ending in '/', into lpBuffer. Returns its length without the
   terminating NUL, or the size needed (with the NUL) when nBufferLength is too small. */
unsigned int GetTempPathA(unsigned int nBufferLength, char *lpBuffer)
{
    const char *dir = getenv("TMPDIR");
    char path[4096];
    size_t len;
    if (dir == NULL || *dir == '\0')
        dir = P_tmpdir;
    len = strlen(dir);
    if (len + 2 > sizeof(path))
        return 0;
    memcpy(path, dir, len + 1);
    if (path[len - 1] != '/') {
        path[len++] = '/';
        path[len] = '\0';
    }
    if (lpBuffer == NULL || nBufferLength < len + 1)
        return (unsigned int)(len + 1);
    memcpy(lpBuffer, path, len + 1);
    return (unsigned int)len;
}

/* Forms <path><up to 3 prefix chars><hex>.TMP in lpTempFileName, with a number whose file does
   not exist yet, and creates that file empty (what uUnique 0 asks for, the one value the
   program passes). Returns the number used, or 0 on failure. */
unsigned int GetTempFileNameA(const char *lpPathName, const char *lpPrefixString,
                              unsigned int uUnique, char *lpTempFileName)
{
    char prefix[4] = "";
    const char *sep;
    unsigned int n, tries;
    size_t plen;

    if (lpPathName == NULL || lpTempFileName == NULL)
        return 0;
    if (lpPrefixString != NULL)
        strncat(prefix, lpPrefixString, 3);
    plen = strlen(lpPathName);
    sep = (plen > 0 && (lpPathName[plen - 1] == '/' || lpPathName[plen - 1] == '\\')) ? "" : "/";
    n = ((unsigned int)getpid() ^ (unsigned int)rand()) & 0xFFFF;
    for (tries = 0; tries < 0x10000; tries++, n = (n + 1) & 0xFFFF) {
        int fd;
        if (n == 0)
            continue;
        sprintf(lpTempFileName, "%s%s%s%X.TMP", lpPathName, sep, prefix, n);
        fd = open(lpTempFileName, O_CREAT | O_EXCL | O_WRONLY, 0600);
        if (fd >= 0) {
            close(fd);
            return n;
        }
        if (errno != EEXIST)
            return 0;
    }
    return 0;
}

/* High bit set means the key is down; no keyboard state is available here, so none is. */
short GetKeyState(int nVirtKey)
{
    (void)nVirtKey;
    return 0;
}
