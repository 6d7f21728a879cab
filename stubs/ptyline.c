/* Stand-in for the line control of a real serial port, for the pseudo-terminals of stubs/cable.
 * Put in with LD_PRELOAD, it lets Mono's SerialPort open a pty with the designer's settings: a pty
 * has no modem lines, so the ioctls for DTR and RTS answer as if they were there, and a pty has no
 * parity, so a setting that asks for it is taken without it. Everything else goes through. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <unistd.h>

int ioctl(int fd, unsigned long request, ...)
{
	static int (*real_ioctl)(int, unsigned long, ...);
	va_list args;
	void *arg;
	int result;

	va_start(args, request);
	arg = va_arg(args, void *);
	va_end(args);
	if (!real_ioctl)
		real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
	result = real_ioctl(fd, request, arg);
	if (result == -1 && errno == ENOTTY && isatty(fd)) {
		if (request == TIOCMGET) {
			*(int *)arg = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CD;
			return 0;
		}
		if (request == TIOCMBIS || request == TIOCMBIC || request == TIOCMSET)
			return 0;
	}
	return result;
}

int tcsetattr(int fd, int actions, const struct termios *settings)
{
	static int (*real_tcsetattr)(int, int, const struct termios *);
	struct termios without_parity;
	int result;

	if (!real_tcsetattr)
		real_tcsetattr = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
	result = real_tcsetattr(fd, actions, settings);
	if (result == -1 && errno == EINVAL && (settings->c_cflag & PARENB)) {
		without_parity = *settings;
		without_parity.c_cflag &= ~(PARENB | PARODD | CMSPAR);
		result = real_tcsetattr(fd, actions, &without_parity);
	}
	return result;
}
