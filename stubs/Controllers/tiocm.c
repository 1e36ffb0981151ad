/* Stand-in for the modem-control lines of a real serial port (LD_PRELOAD library).
 * The simulated controllers sit on pseudo-terminals, which have no modem lines: there
 * ioctl TIOCMGET/TIOCMSET/TIOCMBIS/TIOCMBIC fail with ENOTTY, and Mono's SerialPort then
 * refuses to open the port. This lets exactly those four calls succeed where they fail
 * (TIOCMGET reports no line set). A pseudo-terminal has no parity either: where tcsetattr
 * refuses a setting with parity (EINVAL), it is set again without. Every other call, and every
 * real port, is untouched.
 * Built by stubs/Controllers/start; preloaded into the programs and tests that open a port. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <termios.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, void *);
    va_list ap;
    void *arg;
    int rc;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    rc = real_ioctl(fd, request, arg);
    if (rc == -1 && (errno == ENOTTY || errno == EINVAL) &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET && arg)
            *(int *)arg = 0;
        return 0;
    }
    return rc;
}

int tcsetattr(int fd, int action, const struct termios *tio)
{
    static int (*real_tcsetattr)(int, int, const struct termios *);
    struct termios plain;
    int rc;

    if (!real_tcsetattr)
        real_tcsetattr = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    rc = real_tcsetattr(fd, action, tio);
    if (rc == -1 && errno == EINVAL && (tio->c_cflag & PARENB)) {
        plain = *tio;
        plain.c_cflag &= ~(PARENB | PARODD);
        rc = real_tcsetattr(fd, action, &plain);
    }
    return rc;
}
