/*
 * Stand-in for the modem lines of a serial port, for a pseudo-terminal made by socat.
 * A pseudo-terminal has no DTR, RTS or other modem lines, so its modem-control ioctls fail
 * with ENOTTY and Mono's SerialPort.Open throws. Loaded by LD_PRELOAD, this answers those
 * ioctls, where the device lacks them, as a line with no signals; every other call goes to
 * the real ioctl.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
	static int (*real_ioctl)(int, unsigned long, void *);
	va_list args;
	void *arg;
	int result;

	va_start(args, request);
	arg = va_arg(args, void *);
	va_end(args);
	if (!real_ioctl)
		real_ioctl = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
	result = real_ioctl(fd, request, arg);
	if (result == -1 && errno == ENOTTY && (request == TIOCMGET || request == TIOCMSET ||
	    request == TIOCMBIS || request == TIOCMBIC)) {
		if (request == TIOCMGET)
			*(int *)arg = 0;
		return 0;
	}
	return result;
}
