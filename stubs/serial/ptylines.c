/* Stand-in for a serial port's modem lines on a pseudo-terminal.
 *
 * This machine has no serial port, so RS232 runs on a socat pseudo-terminal (/dev/ttyUSB0).
 * Mono's SerialPort.Open sets DTR and RTS with TIOCMGET and TIOCMSET, which a pseudo-terminal
 * lacks ("Inappropriate ioctl for device"). Loaded with LD_PRELOAD, this answers those two on a
 * pseudo-terminal as a port with no lines would (TIOCMGET: none set; TIOCMSET: done) and passes
 * every other call through unchanged. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <string.h>
#include <sys/ioctl.h>
#include <unistd.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, void *);
    va_list args;
    void *arg;
    const char *name;

    va_start(args, request);
    arg = va_arg(args, void *);
    va_end(args);
    if (request == TIOCMGET || request == TIOCMSET) {
        name = ttyname(fd);
        if (name != NULL && strncmp(name, "/dev/pts/", 9) == 0) {
            if (request == TIOCMGET)
                *(int *)arg = 0;
            return 0;
        }
    }
    if (real_ioctl == NULL)
        real_ioctl = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    return real_ioctl(fd, request, arg);
}
