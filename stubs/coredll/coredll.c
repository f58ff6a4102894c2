/*
 * Stand-in for Windows CE's coredll.dll serial-port calls, for Mono on Linux (built as
 * stubs/lib/libcoredll.so, found through LD_LIBRARY_PATH). CreateFile("COMn:") opens the
 * serial device or pty that the environment variable COREDLL_COMn names; the other calls act on
 * that file descriptor: real reads and writes, the read timeouts honoured, the baud rate, data
 * bits, parity and stop bits applied where the device takes them, and refused as a driver refuses
 * them where they are no valid line setting.
 */
#include <errno.h>
#include <fcntl.h>
#include <poll.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <termios.h>
#include <time.h>
#include <unistd.h>

typedef struct { unsigned int interval, multiplier, constant, write_multiplier, write_constant; } COMMTIMEOUTS;
/* The callers' DCB: the flags are bits of one word (fDtrControl bits 4-5, fRtsControl 12-13). */
typedef struct {
	unsigned int length, baud, flags;
	unsigned short reserved, xon_limit, xoff_limit;
	unsigned char byte_size, parity, stop_bits;
	char xon, xoff, error, eof, event;
	unsigned short reserved1;
} DCB;

#define MAXHANDLES 1024
#define MAXDWORD 0xFFFFFFFFu
static COMMTIMEOUTS timeouts[MAXHANDLES];
/* The state SetCommState last set on each handle, whose rate a pty may not take (14400, 28800). */
static DCB states[MAXHANDLES];
static __thread int last_error;

static int valid(int h)
{
	if (h > 0 && h < MAXHANDLES && fcntl(h, F_GETFD) != -1)
		return 1;
	last_error = 6; /* ERROR_INVALID_HANDLE */
	return 0;
}

static const struct { int rate; speed_t code; } speeds[] = {
	{1200, B1200}, {2400, B2400}, {4800, B4800}, {9600, B9600}, {19200, B19200},
	{38400, B38400}, {57600, B57600}, {115200, B115200}
};

int CreateFile(const char *name, int access, int share, int security, int disposition, int flags, int template)
{
	char key[32];
	size_t n = strlen(name);
	snprintf(key, sizeof key, "COREDLL_%.*s", (int)(n && name[n - 1] == ':' ? n - 1 : n), name);
	const char *path = getenv(key);
	int fd = path ? open(path, O_RDWR | O_NOCTTY) : -1;
	if (fd < 0 || fd >= MAXHANDLES) {
		last_error = 2; /* ERROR_FILE_NOT_FOUND */
		return -1;
	}
	struct termios t;
	/* Binary mode, 8 data bits, no parity, one stop bit: what cfmakeraw sets. */
	states[fd] = (DCB){.length = sizeof(DCB), .flags = 1, .byte_size = 8};
	if (tcgetattr(fd, &t) == 0) {
		cfmakeraw(&t);
		tcsetattr(fd, TCSANOW, &t);
		for (size_t i = 0; i < sizeof speeds / sizeof *speeds; i++)
			if (speeds[i].code == cfgetospeed(&t))
				states[fd].baud = speeds[i].rate;
	}
	/* A new port's reads wait as a device's serial driver starts them, until SetCommTimeouts says
	 * otherwise: 250 ms between bytes, and 10 ms a byte plus 100 ms in all. */
	timeouts[fd] = (COMMTIMEOUTS){250, 10, 100, 10, 100};
	return fd;
}

int CloseHandle(int h)
{
	if (!valid(h))
		return 0;
	return close(h) == 0;
}

static long now_ms(void)
{
	struct timespec ts;
	clock_gettime(CLOCK_MONOTONIC, &ts);
	return ts.tv_sec * 1000L + ts.tv_nsec / 1000000;
}

static int wait_readable(int h, long ms)
{
	struct pollfd p = {h, POLLIN, 0};
	return poll(&p, 1, ms < 0 ? -1 : (int)ms) > 0;
}

int ReadFile(int h, unsigned char *buf, int want, int *got, void *overlapped)
{
	*got = 0;
	if (!valid(h))
		return 0;
	COMMTIMEOUTS *t = &timeouts[h];
	long total = (long)t->multiplier * want + t->constant;
	long deadline = total ? now_ms() + total : -1;
	int immediate = t->interval == MAXDWORD && total == 0;
	while (*got < want) {
		long wait;
		if (immediate)
			wait = 0;
		else if (*got > 0 && t->interval)
			wait = t->interval;
		else
			wait = -1;
		if (deadline >= 0) {
			long left = deadline - now_ms();
			if (left < 0)
				left = 0;
			if (wait < 0 || left < wait)
				wait = left;
		}
		if (!wait_readable(h, wait))
			break;
		ssize_t r = read(h, buf + *got, want - *got);
		if (r <= 0)
			break;
		*got += r;
	}
	return 1;
}

int WriteFile(int h, const unsigned char *buf, int count, int *written, int overlapped)
{
	*written = 0;
	if (!valid(h))
		return 0;
	while (*written < count) {
		ssize_t w = write(h, buf + *written, count - *written);
		if (w < 0) {
			last_error = errno;
			return 0;
		}
		*written += w;
	}
	return 1;
}

int GetCommState(int h, DCB *dcb)
{
	if (!valid(h))
		return 0;
	*dcb = states[h];
	return 1;
}

int SetCommState(int h, DCB *dcb)
{
	struct termios t;
	if (!valid(h) || tcgetattr(h, &t) != 0)
		return 0;
	/* 5 to 8 data bits; 1.5 stop bits (1) go only with 5 data bits, 2 stop bits (2) not with 5. */
	if (dcb->byte_size < 5 || dcb->byte_size > 8 || dcb->parity > 4 || dcb->stop_bits > 2 ||
	    (dcb->stop_bits == 1 && dcb->byte_size != 5) || (dcb->stop_bits == 2 && dcb->byte_size == 5)) {
		last_error = 87; /* ERROR_INVALID_PARAMETER */
		return 0;
	}
	static const tcflag_t sizes[] = {CS5, CS6, CS7, CS8};
	t.c_cflag &= ~(CSIZE | CSTOPB | PARENB | PARODD | CMSPAR);
	t.c_cflag |= sizes[dcb->byte_size - 5] | (dcb->stop_bits ? CSTOPB : 0);
	/* Odd, even, mark, space: 1 to 4. */
	if (dcb->parity)
		t.c_cflag |= PARENB | (dcb->parity % 2 ? PARODD : 0) | (dcb->parity > 2 ? CMSPAR : 0);
	for (size_t i = 0; i < sizeof speeds / sizeof *speeds; i++)
		if (speeds[i].rate == dcb->baud) {
			cfsetispeed(&t, speeds[i].code);
			cfsetospeed(&t, speeds[i].code);
		}
	tcsetattr(h, TCSANOW, &t);
	states[h] = *dcb;
	states[h].length = sizeof(DCB);
	return 1;
}

int GetCommTimeouts(int h, COMMTIMEOUTS *t)
{
	if (!valid(h))
		return 0;
	*t = timeouts[h];
	return 1;
}

int SetCommTimeouts(int h, const COMMTIMEOUTS *t)
{
	if (!valid(h))
		return 0;
	timeouts[h] = *t;
	return 1;
}

/* DTR, RTS and the other line functions have no wire on a pty: they succeed on an open port. */
int EscapeCommFunction(int h, int function)
{
	return valid(h);
}

int ClearCommError(int h, int *errors, int *status)
{
	*errors = 0;
	*status = 0;
	return valid(h);
}

int GetLastError(void)
{
	return last_error;
}
