/* Serial-line stand-in: a pseudo-terminal (the COM<n> links that socat makes here) stands in for a
 * serial port, but it has no modem lines, and Mono's SerialPort fails when it sets RTS/DTR. Loaded
 * with LD_PRELOAD, this lets the modem-line ioctls TIOCMGET/TIOCMSET/TIOCMBIS/TIOCMBIC succeed on a
 * descriptor that refuses them, keeping the lines' state per descriptor. A pty also refuses some
 * parity settings it can't keep (tcsetattr fails with EINVAL when a port is opened again with
 * even parity): that is taken as done, as a serial port would. All else goes to libc. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <unistd.h>

static int lines[1024];

int ioctl(int fd, unsigned long req, ...)
{
    static int (*real)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, req);
    int *arg = va_arg(ap, int *);
    va_end(ap);
    if (!real)
        real = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int r = real(fd, req, arg);
    if (r == 0 || (errno != ENOTTY && errno != EINVAL) || fd < 0 || fd >= 1024 || !arg)
        return r;
    switch (req) {
    case TIOCMGET: *arg = lines[fd]; return 0;
    case TIOCMSET: lines[fd] = *arg; return 0;
    case TIOCMBIS: lines[fd] |= *arg; return 0;
    case TIOCMBIC: lines[fd] &= ~*arg; return 0;
    }
    return r;
}

int tcsetattr(int fd, int act, const struct termios *t)
{
    static int (*real)(int, int, const struct termios *);
    if (!real)
        real = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    int r = real(fd, act, t);
    return r != 0 && errno == EINVAL && isatty(fd) ? 0 : r;
}
