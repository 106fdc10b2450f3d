/* Stand-in for kernel32.dll's MoveFileExW, the one kernel32 call EldaNix makes (frmMain.PublishWithRetry).
 * kernel32 is Windows-only; Mono looks kernel32 up in its own process, so this library is loaded with
 * LD_PRELOAD. It takes the two UTF-16 Windows paths, turns "\" into "/" (as MONO_IOMAP=all does for the
 * managed side), renames the file, and on failure returns 0 with errno set to the Win32 error code,
 * which Mono hands on as the last error (Marshal.GetLastWin32Error). */
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <sys/stat.h>
#include <unistd.h>

#define MOVEFILE_REPLACE_EXISTING 0x1

static void to_unix_path(const uint16_t *w, char *out, size_t size)
{
    size_t n = 0;
    for (; *w && n + 4 < size; w++) {
        uint32_t c = *w;
        if (c >= 0xD800 && c <= 0xDBFF && w[1] >= 0xDC00 && w[1] <= 0xDFFF) {
            c = 0x10000 + ((c - 0xD800) << 10) + (w[1] - 0xDC00);
            w++;
        }
        if (c == '\\') c = '/';
        if (c < 0x80) {
            out[n++] = (char)c;
        } else if (c < 0x800) {
            out[n++] = (char)(0xC0 | (c >> 6));
            out[n++] = (char)(0x80 | (c & 0x3F));
        } else if (c < 0x10000) {
            out[n++] = (char)(0xE0 | (c >> 12));
            out[n++] = (char)(0x80 | ((c >> 6) & 0x3F));
            out[n++] = (char)(0x80 | (c & 0x3F));
        } else {
            out[n++] = (char)(0xF0 | (c >> 18));
            out[n++] = (char)(0x80 | ((c >> 12) & 0x3F));
            out[n++] = (char)(0x80 | ((c >> 6) & 0x3F));
            out[n++] = (char)(0x80 | (c & 0x3F));
        }
    }
    out[n] = 0;
}

static int win32_error(int e)
{
    switch (e) {
    case ENOENT: return 2;          /* ERROR_FILE_NOT_FOUND */
    case ENOTDIR: return 3;         /* ERROR_PATH_NOT_FOUND */
    case EACCES: case EPERM: case EISDIR: case EROFS: return 5; /* ERROR_ACCESS_DENIED */
    case EBUSY: case ETXTBSY: return 32; /* ERROR_SHARING_VIOLATION */
    case EXDEV: return 17;          /* ERROR_NOT_SAME_DEVICE */
    case EEXIST: case ENOTEMPTY: return 183; /* ERROR_ALREADY_EXISTS */
    case ENAMETOOLONG: return 206;  /* ERROR_FILENAME_EXCED_RANGE */
    case ENOSPC: return 112;        /* ERROR_DISK_FULL */
    default: return 31;             /* ERROR_GEN_FAILURE */
    }
}

int MoveFileExW(const uint16_t *existing, const uint16_t *target, uint32_t flags)
{
    char from[4096], to[4096];
    struct stat st;

    if (!existing || !target) { errno = 87; return 0; } /* ERROR_INVALID_PARAMETER */
    to_unix_path(existing, from, sizeof from);
    to_unix_path(target, to, sizeof to);

    if (!(flags & MOVEFILE_REPLACE_EXISTING) && lstat(to, &st) == 0) { errno = 183; return 0; }
    if (rename(from, to) != 0) { errno = win32_error(errno); return 0; }
    return 1;
}
