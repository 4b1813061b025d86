/* Stand-in (not Windows): plays msvcrt.dll's _kbhit and _getch and Kernel32.dll's CreateEvent and
   WaitForSingleObject, with the clock, keyboard and event helpers that card.c shares. */
#include "stub.h"
#include <errno.h>
#include <poll.h>
#include <pthread.h>
#include <stdlib.h>
#include <termios.h>
#include <time.h>
#include <unistd.h>

typedef struct { pthread_mutex_t lock; pthread_cond_t cond; int manual, set; } event_t;

double stub_now(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec + t.tv_nsec / 1e9;
}

void stub_sleep(double seconds)
{
    if (seconds <= 0) return;
    struct timespec t = { (time_t)seconds, (long)((seconds - (time_t)seconds) * 1e9) };
    while (nanosleep(&t, &t) == -1 && errno == EINTR) ;   /* a signal leaves the rest in t */
}

void *CreateEvent(const char *attributes, BOOL manualReset, BOOL initialState, const char *name)
{
    event_t *e = calloc(1, sizeof *e);
    pthread_condattr_t a;
    pthread_condattr_init(&a);
    pthread_condattr_setclock(&a, CLOCK_MONOTONIC);
    pthread_cond_init(&e->cond, &a);
    pthread_mutex_init(&e->lock, NULL);
    e->manual = manualReset;
    e->set = initialState;
    return e;
}

void stub_event_set(void *event)
{
    event_t *e = event;
    if (!e) return;
    pthread_mutex_lock(&e->lock);
    e->set = 1;
    pthread_cond_broadcast(&e->cond);
    pthread_mutex_unlock(&e->lock);
}

/* Returns 0 (WAIT_OBJECT_0) when the event is set within the milliseconds given, else 0x102
   (WAIT_TIMEOUT); -1 (INFINITE) waits for ever. An auto-reset event is reset by the wait. */
int WaitForSingleObject(void *handle, int milliseconds)
{
    event_t *e = handle;
    struct timespec end;
    int result = 0;
    if (!e) return -1;
    clock_gettime(CLOCK_MONOTONIC, &end);
    end.tv_sec += milliseconds / 1000 + (end.tv_nsec + milliseconds % 1000 * 1000000L) / 1000000000L;
    end.tv_nsec = (end.tv_nsec + milliseconds % 1000 * 1000000L) % 1000000000L;
    pthread_mutex_lock(&e->lock);
    while (!e->set && result != ETIMEDOUT)
        result = milliseconds == -1 ? pthread_cond_wait(&e->cond, &e->lock)
                                    : pthread_cond_timedwait(&e->cond, &e->lock, &end);
    int set = e->set;
    if (set && !e->manual) e->set = 0;
    pthread_mutex_unlock(&e->lock);
    return set ? 0 : 0x102;
}

/* On a terminal, keys are taken one at a time and without echo until the process ends. */
static struct termios saved;
static int terminalSet;

static void restore_terminal(void) { tcsetattr(0, TCSANOW, &saved); }

static void set_terminal(void)
{
    if (terminalSet || !isatty(0)) return;
    terminalSet = 1;
    tcgetattr(0, &saved);
    struct termios t = saved;
    t.c_lflag &= ~(ICANON | ECHO);
    t.c_cc[VMIN] = 1;
    t.c_cc[VTIME] = 0;
    tcsetattr(0, TCSANOW, &t);
    atexit(restore_terminal);
}

int stub_kbhit(void)
{
    struct pollfd p = { 0, POLLIN, 0 };
    set_terminal();
    return poll(&p, 1, 0) > 0;
}

int stub_getch(void)
{
    unsigned char c;
    set_terminal();
    return read(0, &c, 1) == 1 ? c : -1;
}

int _kbhit(void) { return stub_kbhit(); }
int _getch(void) { return stub_getch(); }

/* Unit codes 0 to 6 are ns, us, ms, s, m, h, d; 7 (AUTO) picks the largest unit in which the time
   is at least 1. Only the unit's first character is written to the unit text. */
double stub_cpu_time(int unit, int *retUnit, char *unitText)
{
    static const double seconds[] = { 1e-9, 1e-6, 1e-3, 1, 60, 3600, 86400 };
    double now = stub_now();
    if (unit < 0 || unit > 7) return 0;
    if (unit == 7)
        for (unit = 6; unit > 0 && now < seconds[unit]; unit--) ;
    if (retUnit) *retUnit = unit;
    if (unitText) *unitText = "numsmhd"[unit];
    return now / seconds[unit];
}
