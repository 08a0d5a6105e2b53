// Stand-in for the modem-control lines (DTR, RTS, CTS, DSR, CD) of a serial port, for a pseudo-terminal that
// stands in for the port (011's instrument stand-in, stubs/Disto3DInstrument, answers on one). A pseudo-terminal
// has no such lines: the TIOCMGET/TIOCMSET/TIOCMBIS/TIOCMBIC requests fail on it, and Mono 6.8's SerialPort.Open
// (which sets DTR and RTS through them) then fails. Loaded with LD_PRELOAD, this library answers those requests
// for a terminal that refuses them, from one set of lines kept for the process; every other request goes to the
// C library unchanged. Built as libSerialLines.so by SerialLines.targets.
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <unistd.h>

static int lines = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CD;

int ioctl(int fd, unsigned long request, ...)
{
    static int (*next)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    void* arg = va_arg(ap, void*);
    va_end(ap);
    if (next == NULL) next = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int rc = next(fd, request, arg);
    int error = errno;
    if (rc == -1 && (error == ENOTTY || error == EINVAL) && isatty(fd))
    {
        switch (request)
        {
            case TIOCMGET: *(int*)arg = lines; return 0;
            case TIOCMSET: lines = *(int*)arg; return 0;
            case TIOCMBIS: lines |= *(int*)arg; return 0;
            case TIOCMBIC: lines &= ~*(int*)arg; return 0;
        }
        errno = error;
    }
    return rc;
}
