/* Test aid, loaded with LD_PRELOAD: a pseudo-terminal has no modem lines, and Mono's SerialPort
   fails to open one because setting DTR/RTS (TIOCM* ioctls) or a custom baud rate (TIOC?SERIAL)
   gives ENOTTY. Here those calls on a pty succeed (modem lines read as off), so a socat pty can
   stand in for a COM port. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <string.h>
#include <sys/ioctl.h>
#include <linux/serial.h>

int ioctl(int fd, unsigned long request, ...) {
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl) real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int rc = real_ioctl(fd, request, arg);
    if (rc == -1 && errno == ENOTTY &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC ||
         request == TIOCGSERIAL || request == TIOCSSERIAL)) {
        if (request == TIOCMGET) *(int *)arg = 0;
        if (request == TIOCGSERIAL) memset(arg, 0, sizeof(struct serial_struct));
        return 0;
    }
    return rc;
}
