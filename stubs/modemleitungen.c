/* Stand-in for the modem lines of a serial port, loaded with LD_PRELOAD.
   A pseudo-terminal has no DTR/RTS lines and refuses TIOCMGET/TIOCMSET/TIOCMBIS/TIOCMBIC
   with ENOTTY, so Mono's SerialPort.Open fails on it. Where the kernel says ENOTTY to one
   of these, this library keeps the line bits itself and answers success. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

static int leitungen;

int ioctl(int fd, unsigned long request, ...)
{
    static int (*echt)(int, unsigned long, ...);
    va_list ap;
    int *arg, rc;
    va_start(ap, request);
    arg = va_arg(ap, int *);
    va_end(ap);
    if (!echt)
        echt = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    rc = echt(fd, request, arg);
    if (rc != -1 || errno != ENOTTY)
        return rc;
    switch (request) {
    case TIOCMGET: *arg = leitungen; break;
    case TIOCMSET: leitungen = *arg; break;
    case TIOCMBIS: leitungen |= *arg; break;
    case TIOCMBIC: leitungen &= ~*arg; break;
    default: return rc;
    }
    return 0;
}
