/* Stand-in for the two kernel32 functions that FishFace.cs imports (Sleep, GetTickCount), built as
 * libkernel32.so so that Mono finds DllImport("kernel32") on Linux. */
#include <stdint.h>
#include <time.h>

void Sleep(uint32_t ms)
{
	struct timespec ts = { ms / 1000, (long)(ms % 1000) * 1000000L };
	while (nanosleep(&ts, &ts) != 0)
		;
}

uint32_t GetTickCount(void)
{
	struct timespec ts;
	clock_gettime(CLOCK_MONOTONIC, &ts);
	return (uint32_t)((uint64_t)ts.tv_sec * 1000u + (uint64_t)ts.tv_nsec / 1000000u);
}
