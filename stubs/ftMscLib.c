/* Stand-in for the TX controller's library ftMscLib.dll (the controller is a device), built as
 * libftMscLib.so: only the functions that FishFace.cs calls. Each name in FTMSC_PORTS has a
 * controller of 9 devices with 4 motors each. A motor moves at duty/512 pulses a millisecond, Left
 * toward its end stop at position 0, Right away from it; its counter counts the pulses it moved.
 * Universal input In reads the line "I<n>=<value>" of the file FTMSC_INPUTS; without one, I1..I4
 * read 1 while motor 1..4 stands at 0. Every change of a lamp or motor is traced on stderr. */
#include <math.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

#define NPORT 16
#define NDEV 9
#define NMOT 4
#define NIO 8
#define NOUT 8
#define BAD 1

typedef struct {
	double pos, cnt;	/* position and counter, in pulses */
	int dp, dm;		/* plus duty drives Left, minus duty drives Right */
	int limit;		/* SetMotorExConfig: the controller stops the motor at this count */
} motor_t;

typedef struct {
	int open;
	motor_t mot[NDEV][NMOT];
	int pwm[NDEV][NOUT];
	int digital[NDEV][NIO];
} ctrl_t;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static ctrl_t ctrl[NPORT];
static double last_ms = -1;

static double now_ms(void)
{
	struct timespec ts;
	clock_gettime(CLOCK_MONOTONIC, &ts);
	return ts.tv_sec * 1000.0 + ts.tv_nsec / 1e6;
}

/* Copies the idx-th name of FTMSC_PORTS into buf; returns how many names there are. */
static int port_name(int idx, char *buf, size_t len)
{
	const char *p = getenv("FTMSC_PORTS");
	int n = 0;
	size_t k;

	while (p && *p) {
		p += strspn(p, " ");
		k = strcspn(p, " ");
		if (k == 0)
			break;
		if (n == idx && buf && len > 0) {
			if (k >= len)
				k = len - 1;
			memcpy(buf, p, k);
			buf[k] = 0;
		}
		n++;
		p += k;
	}
	return n;
}

static void trace_motor(int h, int dev, int m)
{
	motor_t *mo = &ctrl[h].mot[dev][m];
	fprintf(stderr, "ftMscLib: port %d dev %d M%d +%d -%d pos %.0f\n", h, dev, m + 1, mo->dp, mo->dm,
		floor(mo->pos));
}

static void set_motor(int h, int dev, int m, int dp, int dm)
{
	motor_t *mo = &ctrl[h].mot[dev][m];
	if (mo->dp == dp && mo->dm == dm)
		return;
	mo->dp = dp;
	mo->dm = dm;
	trace_motor(h, dev, m);
}

static void set_pwm(int h, int dev, int o, int duty)
{
	if (ctrl[h].pwm[dev][o] == duty)
		return;
	ctrl[h].pwm[dev][o] = duty;
	fprintf(stderr, "ftMscLib: port %d dev %d O%d duty %d\n", h, dev, o + 1, duty);
}

static void all_off(int h)
{
	for (int d = 0; d < NDEV; d++) {
		for (int m = 0; m < NMOT; m++) {
			ctrl[h].mot[d][m].limit = 0;
			set_motor(h, d, m, 0, 0);
		}
		for (int o = 0; o < NOUT; o++)
			set_pwm(h, d, o, 0);
	}
}

/* Moves every running motor on by the time since the last call. */
static void advance(void)
{
	double t = now_ms(), dt = last_ms < 0 ? 0 : t - last_ms, d;

	last_ms = t;
	for (int h = 0; h < NPORT; h++)
		for (int dev = 0; dev < NDEV; dev++)
			for (int m = 0; m < NMOT; m++) {
				motor_t *mo = &ctrl[h].mot[dev][m];
				double v = (mo->dm - mo->dp) / 512.0;
				if (v == 0)
					continue;
				d = fabs(v) * dt;
				if (v < 0 && d > mo->pos)
					d = mo->pos;
				if (mo->limit > 0 && d >= mo->limit - mo->cnt)
					d = mo->limit - mo->cnt;
				mo->pos += v < 0 ? -d : d;
				mo->cnt += d;
				if (mo->limit > 0 && mo->cnt >= mo->limit) {
					mo->cnt = mo->limit;
					mo->limit = 0;
					set_motor(h, dev, m, 0, 0);
				}
			}
}

/* Locks and advances the model; returns the controller index of an open handle, else -1. */
static int enter(uint32_t handle)
{
	pthread_mutex_lock(&lock);
	advance();
	if (handle < 1 || handle > NPORT || !ctrl[handle - 1].open)
		return -1;
	return (int)handle - 1;
}

static uint32_t leave(uint32_t rc)
{
	pthread_mutex_unlock(&lock);
	return rc;
}

/* The reading of universal input io (0..7) of controller h, device dev. */
static int input_value(int h, int dev, int io)
{
	const char *path = getenv("FTMSC_INPUTS");
	FILE *f = path ? fopen(path, "r") : NULL;
	char line[128];
	int n, v = 0, found = 0;

	while (f && !found && fgets(line, sizeof line, f))
		if (sscanf(line, " I%d = %d", &n, &v) == 2 && n == io + 1)
			found = 1;
	if (f)
		fclose(f);
	if (!found)
		v = io < NMOT && ctrl[h].mot[dev][io].pos <= 0;
	if (ctrl[h].digital[dev][io])
		v = v != 0;
	return v;
}

uint32_t ftxGetLibVersionStr(char *buf, uint32_t len)
{
	if (len > 0)
		snprintf(buf, len, "ftMscLib stand-in 1.0");
	return 0;
}

uint32_t ftxInitLib(void)
{
	return 0;
}

uint32_t ftxCloseLib(void)
{
	return 0;
}

uint32_t GetAvailableComPorts(int selectMode)
{
	(void)selectMode;
	return (uint32_t)port_name(-1, NULL, 0);
}

uint32_t EnumComPorts(uint32_t idx, char *buf, uint32_t maxlen)
{
	if (idx >= (uint32_t)port_name(-1, NULL, 0))
		return BAD;
	port_name((int)idx, buf, maxlen);
	return 0;
}

uint32_t ftxOpenComDevice(const char *name, uint32_t baud, uint32_t *err)
{
	char buf[112];
	int n = port_name(-1, NULL, 0);

	(void)baud;
	enter(0);
	for (int i = 0; i < n && i < NPORT; i++) {
		port_name(i, buf, sizeof buf);
		if (strcmp(buf, name) == 0) {
			ctrl[i].open = 1;
			*err = 0;
			return leave((uint32_t)i + 1);
		}
	}
	*err = BAD;
	return leave(0);
}

uint32_t ftxCloseDevice(uint32_t handle)
{
	int h = enter(handle);
	if (h < 0)
		return leave(BAD);
	all_off(h);
	ctrl[h].open = 0;
	return leave(0);
}

uint32_t ftxStartTransferArea(uint32_t handle)
{
	return leave(enter(handle) < 0 ? BAD : 0);
}

uint32_t ftxStopTransferArea(uint32_t handle)
{
	int h = enter(handle);
	if (h < 0)
		return leave(BAD);
	all_off(h);
	return leave(0);
}

uint32_t SetOutPwmValues(uint32_t handle, int dev, int out, int duty)
{
	int h = enter(handle);
	if (h < 0 || dev < 0 || dev >= NDEV || out < 0 || out >= NOUT)
		return leave(BAD);
	set_pwm(h, dev, out, duty);
	return leave(0);
}

uint32_t SetOutMotorValues(uint32_t handle, int dev, int m, int duty_p, int duty_m, int brake)
{
	int h = enter(handle);
	(void)brake;
	if (h < 0 || dev < 0 || dev >= NDEV || m < 0 || m >= NMOT)
		return leave(BAD);
	ctrl[h].mot[dev][m].limit = 0;
	set_motor(h, dev, m, duty_p > 0 ? duty_p : 0, duty_m > 0 ? duty_m : 0);
	return leave(0);
}

uint32_t SetMotorExConfig(uint32_t handle, int dev, int m, int duty, int direction, int slave, int count)
{
	int h = enter(handle), ids[2] = { m, slave };
	if (h < 0 || dev < 0 || dev >= NDEV || m < 0 || m >= NMOT || slave < 0 || slave >= NMOT)
		return leave(BAD);
	for (int i = 0; i < 2; i++) {
		motor_t *mo = &ctrl[h].mot[dev][ids[i]];
		mo->cnt = 0;
		mo->limit = count;
		set_motor(h, dev, ids[i], direction == 0 ? duty : 0, direction == 0 ? 0 : duty);
	}
	return leave(0);
}

uint32_t StopMotorExConfig(uint32_t handle, int dev)
{
	int h = enter(handle);
	if (h < 0 || dev < 0 || dev >= NDEV)
		return leave(BAD);
	for (int m = 0; m < NMOT; m++)
		if (ctrl[h].mot[dev][m].limit > 0) {
			ctrl[h].mot[dev][m].limit = 0;
			set_motor(h, dev, m, 0, 0);
		}
	return leave(0);
}

uint32_t SetFtUniConfig(uint32_t handle, int dev, int io, int mode, int digital)
{
	int h = enter(handle);
	(void)mode;
	if (h < 0 || dev < 0 || dev >= NDEV || io < 0 || io >= NIO)
		return leave(BAD);
	ctrl[h].digital[dev][io] = digital != 0;
	return leave(0);
}

uint32_t SetFtCntConfig(uint32_t handle, int dev, int cnt, int mode)
{
	int h = enter(handle);
	(void)mode;
	return leave(h < 0 || dev < 0 || dev >= NDEV || cnt < 0 || cnt >= NMOT ? BAD : 0);
}

uint32_t GetInIOValue(uint32_t handle, int dev, int io, int16_t *value, int32_t *overrun)
{
	int h = enter(handle);
	if (h < 0 || dev < 0 || dev >= NDEV || io < 0 || io >= NIO)
		return leave(BAD);
	*value = (int16_t)input_value(h, dev, io);
	*overrun = 0;
	return leave(0);
}

uint32_t GetInCounterValue(uint32_t handle, int dev, int cnt, int16_t *count, int32_t *state)
{
	int h = enter(handle);
	if (h < 0 || dev < 0 || dev >= NDEV || cnt < 0 || cnt >= NMOT)
		return leave(BAD);
	*count = (int16_t)floor(ctrl[h].mot[dev][cnt].cnt);
	*state = *count & 1;
	return leave(0);
}

uint32_t SetOutCounterReset(uint32_t handle, int dev, int cnt)
{
	int h = enter(handle);
	if (h < 0 || dev < 0 || dev >= NDEV || cnt < 0 || cnt >= NMOT)
		return leave(BAD);
	ctrl[h].mot[dev][cnt].cnt = 0;
	return leave(0);
}
