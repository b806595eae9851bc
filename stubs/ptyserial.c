/* Stand-in help for the serial link: loaded with LD_PRELOAD, it lets Mono's SerialPort.Open work
   on a pseudo-terminal. tcsetattr is retried without parity, which a pseudo-terminal refuses, and
   the modem-line ioctls that a pseudo-terminal lacks are answered as done, with the lines up. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <termios.h>

int tcsetattr(int fd, int act, const struct termios *t)
{
    static int (*real)(int, int, const struct termios *);
    if (!real)
        real = dlsym(RTLD_NEXT, "tcsetattr");
    int ret = real(fd, act, t);
    if (ret != 0 && errno == EINVAL && (t->c_cflag & (PARENB | PARODD))) {
        struct termios t2 = *t;
        t2.c_cflag &= ~(PARENB | PARODD);
        ret = real(fd, act, &t2);
    }
    return ret;
}

int ioctl(int fd, unsigned long req, ...)
{
    static int (*real)(int, unsigned long, void *);
    va_list ap;
    va_start(ap, req);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    if (!real)
        real = dlsym(RTLD_NEXT, "ioctl");
    int ret = real(fd, req, arg);
    if (ret != 0 && (req == TIOCMGET || req == TIOCMSET || req == TIOCMBIS || req == TIOCMBIC)) {
        if (req == TIOCMGET)
            *(int *)arg = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CAR;
        errno = 0;
        ret = 0;
    }
    return ret;
}
