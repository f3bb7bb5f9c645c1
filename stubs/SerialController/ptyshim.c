/* Stand-in for the modem-control lines of a real serial port (LD_PRELOAD shim for mono).
 * Mono's SerialPort sets and reads DTR/RTS/CTS/DSR with the TIOCM* ioctls; a pseudo-terminal
 * (the simulated controller in stubs/SerialController) rejects them with ENOTTY, so Open fails.
 * When one of those ioctls fails with ENOTTY this answers it as a port with all lines up. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int rc;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    rc = real_ioctl(fd, request, arg);
    if (rc == -1 && errno == ENOTTY) {
        switch (request) {
        case TIOCMGET:
            *(int *)arg = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CD;
            return 0;
        case TIOCMSET: case TIOCMBIS: case TIOCMBIC:
            return 0;
        }
    }
    return rc;
}
