/* Stand-in (not the real driver): declarations shared by win.c and card.c, the C stand-ins that
   play the acquisition cards' drivers and the Windows calls of the project on this machine. */
#include <stdint.h>

typedef int BOOL;                      /* The managed side marshals bool as a 4-byte BOOL. */

double stub_now(void);                 /* Monotonic clock, in seconds. */
void stub_sleep(double seconds);
void stub_event_set(void *event);      /* Signals an event made by CreateEvent; NULL is ignored. */
int stub_kbhit(void);
int stub_getch(void);
double stub_cpu_time(int unit, int *retUnit, char *unitText);
