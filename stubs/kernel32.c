/* Stand-in for the Windows library kernel32, which Module1 declares and Mono can't load here: Sleep,
   the one member of it that Expo calls. gcc builds it into libkernel32.so beside Expo.exe. */
#include <time.h>

void Sleep(int dwMilliseconds)
{
    struct timespec wait = { dwMilliseconds / 1000, (dwMilliseconds % 1000) * 1000000L };
    nanosleep(&wait, NULL);
}
