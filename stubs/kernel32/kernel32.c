/*
 * Stand-in for Windows' kernel32.dll: only CreateFile and GetLastError, the two functions that
 * ValteRix's OLE.NativeMethods binds. Built by ValteRix/src/ValteRix.vbproj when not on
 * Windows and copied beside the binaries as kernel32.dll.so, the name .NET probes for
 * "kernel32.dll".
 *
 * CreateFile receives the path as UTF-16 (CharSet.Unicode), drops a leading \\?\ prefix, opens
 * the file read-only whatever the other arguments ask, and returns the file descriptor, which
 * the runtime wraps in a SafeFileHandle; on failure it returns -1 (INVALID_HANDLE_VALUE) and
 * keeps errno for GetLastError.
 */
#include <errno.h>
#include <fcntl.h>
#include <stddef.h>
#include <stdint.h>

static uint32_t last_error;

intptr_t CreateFile(const uint16_t *name, uint32_t access, uint32_t share, void *security,
                    uint32_t disposition, uint32_t flags, void *template_file)
{
    char path[4096];
    size_t n = 0;

    if (name[0] == '\\' && name[1] == '\\' && name[2] == '?' && name[3] == '\\')
        name += 4;
    /* UTF-16 to UTF-8. */
    for (; *name != 0 && n + 4 < sizeof path; name++) {
        uint32_t c = *name;
        if (c >= 0xD800 && c < 0xDC00 && name[1] >= 0xDC00 && name[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++name - 0xDC00);
        if (c < 0x80) {
            path[n++] = (char)c;
        } else if (c < 0x800) {
            path[n++] = (char)(0xC0 | c >> 6);
            path[n++] = (char)(0x80 | (c & 0x3F));
        } else if (c < 0x10000) {
            path[n++] = (char)(0xE0 | c >> 12);
            path[n++] = (char)(0x80 | (c >> 6 & 0x3F));
            path[n++] = (char)(0x80 | (c & 0x3F));
        } else {
            path[n++] = (char)(0xF0 | c >> 18);
            path[n++] = (char)(0x80 | (c >> 12 & 0x3F));
            path[n++] = (char)(0x80 | (c >> 6 & 0x3F));
            path[n++] = (char)(0x80 | (c & 0x3F));
        }
    }
    path[n] = 0;

    int fd = open(path, O_RDONLY | O_CLOEXEC);
    if (fd < 0)
        last_error = (uint32_t)errno;
    return fd;
}

uint32_t GetLastError(void)
{
    return last_error;
}
