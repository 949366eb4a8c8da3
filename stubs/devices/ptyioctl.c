/* Stand-in part for the kiosk's serial ports: an LD_PRELOAD library that lets Mono's SerialPort
 * open a pseudo-terminal (the device stand-in's COMn links) as it opens a real port.
 * - A pty has no modem-control lines, so TIOCMGET/TIOCMSET/TIOCMBIS/TIOCMBIC fail there with
 *   ENOTTY or EINVAL and SerialPort.Open throws. Here those four succeed on a terminal (TIOCMGET
 *   reports DTR, RTS, CTS, DSR and CD up).
 * - A pty has no parity either: the kernel drops PARENB and glibc's tcsetattr then fails with
 *   EINVAL, so a port opened with even parity (the note acceptor) throws. Here such a tcsetattr is
 *   made again without PARENB.
 * Every other call, and every call on a real port, goes through unchanged.
 * Build: gcc -shared -fPIC -o libptyioctl.so ptyioctl.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <unistd.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, void *);
    va_list args;
    void *arg;
    int rc, err, saved = errno;

    va_start(args, request);
    arg = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    rc = real_ioctl(fd, request, arg);
    err = errno;
    if (rc == 0 || (err != ENOTTY && err != EINVAL)
        || (request != TIOCMGET && request != TIOCMSET && request != TIOCMBIS && request != TIOCMBIC)
        || !isatty(fd)) {
        errno = err;
        return rc;
    }
    if (request == TIOCMGET && arg)
        *(int *)arg = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CD;
    errno = saved;
    return 0;
}

int tcsetattr(int fd, int actions, const struct termios *tio)
{
    static int (*real_tcsetattr)(int, int, const struct termios *);
    struct termios without;
    int rc, err, saved = errno;

    if (!real_tcsetattr)
        real_tcsetattr = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    rc = real_tcsetattr(fd, actions, tio);
    err = errno;
    if (rc == 0 || err != EINVAL || !tio || !(tio->c_cflag & PARENB)) {
        errno = err;
        return rc;
    }
    without = *tio;
    without.c_cflag &= ~(PARENB | PARODD);
    errno = saved;
    if (real_tcsetattr(fd, actions, &without) == 0)
        return 0;
    errno = err;
    return rc;
}
