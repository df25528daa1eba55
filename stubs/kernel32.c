/*
 * Stand-in for the two kernel32 calls the forms make, built as libkernel32.so so that
 * Mono finds it beside both programs: Beep makes no sound, GetTickCount gives the
 * milliseconds of a monotonic clock as a 32-bit DWORD.
 */
#include <time.h>

int Beep(int Frequenz, int Dauer)
{
    (void)Frequenz;
    (void)Dauer;
    return 1;
}

unsigned int GetTickCount(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return (unsigned int)(ts.tv_sec * 1000LL + ts.tv_nsec / 1000000);
}
