/* Stand-in for a serial line's modem control lines (an LD_PRELOAD library for mono, used here only).
   A pty stands for the cable here, and it answers TIOCMGET, TIOCMSET, TIOCMBIS and TIOCMBIC with ENOTTY,
   which makes Mono's SerialPort.Open fail. This ioctl() answers them with success instead, keeping the
   bits that it was given. Build: gcc -shared -fPIC -o serial.so serial.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

static int lines; /* the modem control lines as last set */

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    int *arg = va_arg(ap, int *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int result = real_ioctl(fd, request, arg);
    if (result == -1 && errno == ENOTTY && arg) {
        switch (request) {
        case TIOCMGET: *arg = lines; return 0;
        case TIOCMSET: lines = *arg; return 0;
        case TIOCMBIS: lines |= *arg; return 0;
        case TIOCMBIC: lines &= ~*arg; return 0;
        }
    }
    return result;
}
