/* Stand-in for a serial port's modem lines (DTR, RTS, CTS, DSR, CD, RI) on a pseudo-terminal.
 * A pseudo-terminal has none, so the kernel answers TIOCMGET, TIOCMSET, TIOCMBIS and TIOCMBIC
 * with ENOTTY and Mono's SerialPort.Open fails. Preloaded (LD_PRELOAD), this library keeps the
 * lines' state per descriptor in place of the kernel wherever the kernel says ENOTTY; every other
 * call goes to the real ioctl. Build: cc -shared -fPIC -o libmodemlines.so modemlines.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

static int lines[1024];

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, void *);
    va_list args;
    void *arg;
    int result, *bits;

    va_start(args, request);
    arg = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    result = real_ioctl(fd, request, arg);
    if (result == 0 || errno != ENOTTY || fd < 0 || fd >= 1024)
        return result;
    bits = (int *)arg;
    switch (request) {
    case TIOCMGET: *bits = lines[fd]; return 0;
    case TIOCMSET: lines[fd] = *bits; return 0;
    case TIOCMBIS: lines[fd] |= *bits; return 0;
    case TIOCMBIC: lines[fd] &= ~*bits; return 0;
    }
    return result;
}
