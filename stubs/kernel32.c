/* Stand-in for the two Windows kernel32 functions that ModADS.Unlock4File declares, for Mono on
   Linux, where it is loaded as libkernel32.so beside the exe. They do the real work on this file
   system. */
#include <sys/stat.h>
#include <unistd.h>

/* The path's attributes (directory, read-only or normal), or -1 when it does not exist. */
int GetFileAttributes(const char *path)
{
    struct stat st;
    if (stat(path, &st) != 0) return -1;
    if (S_ISDIR(st.st_mode)) return 0x10;
    return access(path, W_OK) == 0 ? 0x80 : 0x01;
}

/* Deletes the file; nonzero when it is gone. */
int DeleteFile(const char *path)
{
    return unlink(path) == 0;
}
