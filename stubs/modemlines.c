/* Stand-in for the modem lines (DTR, RTS, CTS, ...) of a real serial port.
 * A pseudo-terminal has none: the kernel answers ENOTTY to the modem-line
 * ioctls, and Mono's SerialPort.Open fails on it. Loaded with LD_PRELOAD, this
 * lets TIOCMGET, TIOCMSET, TIOCMBIS and TIOCMBIC succeed where the kernel
 * answers ENOTTY (TIOCMGET reports no line set) and passes every other call
 * through. Build: gcc -shared -fPIC -o modemlines.so modemlines.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list args;
    void *arg;
    int rc;

    va_start(args, request);
    arg = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    rc = real_ioctl(fd, request, arg);
    if (rc == -1 && errno == ENOTTY &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return rc;
}
