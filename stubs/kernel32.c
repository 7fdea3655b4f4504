/*
 * Stand-in for kernel32.dll's CopyFile, the one Windows call that the copy jobs make, for Mono on
 * a machine that is not Windows (App.config maps kernel32.dll to libkernel32.so beside the exe).
 * It takes the UTF-16 paths, drops the "\\?\" prefix, copies the bytes and leaves errno as the
 * Win32 code that the form reads through Err.LastDllError. As on Windows, a copy that replaces an
 * existing file succeeds and still leaves ERROR_ALREADY_EXISTS as that code.
 */
#include <errno.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_PATH_NOT_FOUND 3
#define ERROR_ACCESS_DENIED 5
#define ERROR_FILE_EXISTS 80
#define ERROR_ALREADY_EXISTS 183

/* UTF-16 to UTF-8, without the extended-length prefix; the caller frees the result. */
static char *to_utf8(const uint16_t *text)
{
    static const uint16_t prefix[] = {'\\', '\\', '?', '\\'};
    size_t length = 0, out = 0;
    while (text[length]) length++;
    if (length >= 4 && memcmp(text, prefix, sizeof prefix) == 0) { text += 4; length -= 4; }
    char *result = malloc(length * 3 + 1);
    if (!result) return NULL;
    for (size_t i = 0; i < length; i++) {
        uint32_t c = text[i];
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < length && text[i + 1] >= 0xDC00 && text[i + 1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (text[++i] - 0xDC00);
        if (c < 0x80) result[out++] = (char)c;
        else if (c < 0x800) { result[out++] = 0xC0 | (c >> 6); result[out++] = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { result[out++] = 0xE0 | (c >> 12); result[out++] = 0x80 | ((c >> 6) & 0x3F); result[out++] = 0x80 | (c & 0x3F); }
        else { result[out++] = 0xF0 | (c >> 18); result[out++] = 0x80 | ((c >> 12) & 0x3F); result[out++] = 0x80 | ((c >> 6) & 0x3F); result[out++] = 0x80 | (c & 0x3F); }
    }
    result[out] = '\0';
    return result;
}

static int copy_bytes(const char *source, const char *destination, int fail_if_exists)
{
    int in = open(source, O_RDONLY);
    if (in < 0) return errno == ENOENT ? ERROR_FILE_NOT_FOUND : errno == ENOTDIR ? ERROR_PATH_NOT_FOUND : ERROR_ACCESS_DENIED;
    int out = open(destination, O_WRONLY | O_CREAT | O_TRUNC | (fail_if_exists ? O_EXCL : 0), 0644);
    if (out < 0) {
        int code = errno == EEXIST ? ERROR_FILE_EXISTS : (errno == ENOENT || errno == ENOTDIR) ? ERROR_PATH_NOT_FOUND : ERROR_ACCESS_DENIED;
        close(in);
        return code;
    }
    char buffer[65536];
    ssize_t count;
    int code = ERROR_SUCCESS;
    while ((count = read(in, buffer, sizeof buffer)) > 0)
        if (write(out, buffer, count) != count) { code = ERROR_ACCESS_DENIED; break; }
    if (count < 0) code = ERROR_ACCESS_DENIED;
    close(in);
    if (close(out) != 0) code = ERROR_ACCESS_DENIED;
    return code;
}

int CopyFileW(const uint16_t *existing_file_name, const uint16_t *new_file_name, int fail_if_exists)
{
    char *source = to_utf8(existing_file_name);
    char *destination = to_utf8(new_file_name);
    int existed = destination && access(destination, F_OK) == 0;
    int code = source && destination ? copy_bytes(source, destination, fail_if_exists) : ERROR_ACCESS_DENIED;
    free(source);
    free(destination);
    errno = code == ERROR_SUCCESS && existed ? ERROR_ALREADY_EXISTS : code;
    return code == ERROR_SUCCESS;
}
