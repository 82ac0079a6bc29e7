/* Stand-in for a serial adapter's modem control lines (DTR, RTS, CTS, DSR).
 * A pseudo-terminal has no modem lines and refuses TIOCMGET/TIOCMSET/TIOCMBIS/TIOCMBIC, which
 * makes Mono's SerialPort.Open fail with "Inappropriate ioctl for device". Loaded with
 * LD_PRELOAD, this wraps ioctl: when the real call refuses one of those four requests, it
 * reports success instead (TIOCMGET reports DTR, RTS, CTS and DSR as set). Everything else
 * passes through unchanged.
 * Build: gcc -shared -fPIC -O2 -o stubs/libttyioctl.so stubs/ttyioctl.c -ldl
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list args;
    void *arg;
    int result, saved_errno = errno;

    va_start(args, request);
    arg = va_arg(args, void *);
    va_end(args);

    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");

    result = real_ioctl(fd, request, arg);
    if (result == -1 && (errno == ENOTTY || errno == EINVAL) &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET && arg)
            *(int *)arg = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR;
        errno = saved_errno;
        return 0;
    }
    return result;
}
