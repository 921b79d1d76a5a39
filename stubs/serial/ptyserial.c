/*
 * Stand-in for a serial device's modem lines, for a pseudo-terminal pair (socat) that stands in
 * for the serial device. Mono's SerialPort sets DTR and RTS when it opens a port, and Linux answers
 * those ioctls on a pseudo-terminal with ENOTTY. Loaded with LD_PRELOAD, this answers them as a
 * port whose modem lines are all off, so a port opens on a pseudo-terminal.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list args;
    va_start(args, request);
    void *argument = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int result = real_ioctl(fd, request, argument);
    if (result == -1 && errno == ENOTTY && (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)argument = 0;
        return 0;
    }
    return result;
}
