/*
 * Stand-in for a serial line's modem lines (DTR, RTS, CTS, DSR, CD) on a pseudo-terminal.
 * Mono's SerialPort.Open sets them through ioctl, which a pseudo-terminal refuses. Loaded with
 * LD_PRELOAD, this answers TIOCMGET, TIOCMSET, TIOCMBIS and TIOCMBIC where the real call fails,
 * keeping the lines the program set and reporting CTS, DSR and CD as up, as a connected line
 * would. A pseudo-terminal also drops the parity bit that tcsetattr asks for, which glibc then
 * reports as EINVAL once nothing else changes (on a second open): such a call is made again
 * without it. Every other call goes on to the real one.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <errno.h>
#include <sys/ioctl.h>
#include <termios.h>

static int lines[1024];

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    if (!real)
        real = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int r = real(fd, request, arg);
    if (r == 0 || fd < 0 || fd >= 1024 || arg == 0)
        return r;
    int *bits = arg;
    switch (request) {
    case TIOCMGET: *bits = lines[fd] | TIOCM_CTS | TIOCM_DSR | TIOCM_CD; return 0;
    case TIOCMSET: lines[fd] = *bits; return 0;
    case TIOCMBIS: lines[fd] |= *bits; return 0;
    case TIOCMBIC: lines[fd] &= ~*bits; return 0;
    }
    return r;
}

int tcsetattr(int fd, int action, const struct termios *t)
{
    static int (*real)(int, int, const struct termios *);
    if (!real)
        real = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    int r = real(fd, action, t);
    if (r == 0 || errno != EINVAL || !(t->c_cflag & PARENB))
        return r;
    struct termios c = *t;
    c.c_cflag &= ~PARENB;
    return real(fd, action, &c);
}
