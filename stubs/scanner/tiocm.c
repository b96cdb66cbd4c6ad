/* Stand-in for a serial device's modem lines. Mono's SerialPort reads and sets them with
 * TIOCMGET and TIOCMSET when it opens a port, and a pty (the scanner stand-in) answers neither
 * ("Inappropriate ioctl for device"). Loaded with LD_PRELOAD, this keeps the lines for a pty so
 * that SerialPort opens it; every other ioctl goes to the C library as it is. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <errno.h>
#include <sys/ioctl.h>
#include <unistd.h>

static int lines = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CD;

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real)(int, unsigned long, void *);
    va_list args;
    va_start(args, request);
    void *arg = va_arg(args, void *);
    va_end(args);
    if (!real)
        real = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    int result = real(fd, request, arg);
    if (result == -1 && errno == ENOTTY && isatty(fd)) {
        if (request == TIOCMGET) {
            *(int *)arg = lines;
            return 0;
        }
        if (request == TIOCMSET) {
            lines = *(int *)arg;
            return 0;
        }
    }
    return result;
}
