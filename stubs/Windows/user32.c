/* Stand-in for USER32's FindWindowA and PostMessageA as the add-ins call them (reached through
 * the <dllmap> for USER32.DLL/user32 in each add-in's .dll.config). The calling process is the
 * Office application: each class name looked up names one main window of it, numbered in the
 * order of first lookup; PostMessageA queues the message on that window. */
#include <string.h>

#define MAX_WINDOWS 16
#define MAX_QUEUE 64
struct message { int msg, wParam; long lParam; };
static struct window { char cls[64]; int count; struct message queue[MAX_QUEUE]; } windows[MAX_WINDOWS];
static int nwindows;

void *FindWindowA(const char *lpClassName, const char *lpWindowName)
{
    int i;
    if (!lpClassName) return 0;
    for (i = 0; i < nwindows; i++)
        if (strcmp(windows[i].cls, lpClassName) == 0) return (void *)(long)(i + 1);
    if (nwindows == MAX_WINDOWS) return 0;
    strncpy(windows[nwindows].cls, lpClassName, sizeof windows[0].cls - 1);
    return (void *)(long)++nwindows;
}

/* Returns nonzero when the window exists and the message was queued (the oldest is dropped
 * when the queue is full). */
long PostMessageA(void *hWnd, int wMsg, int wParam, long lParam)
{
    long i = (long)hWnd - 1;
    struct window *w;
    if (i < 0 || i >= nwindows) return 0;
    w = &windows[i];
    if (w->count == MAX_QUEUE) memmove(w->queue, w->queue + 1, sizeof w->queue - sizeof w->queue[0]), w->count--;
    w->queue[w->count++] = (struct message){ wMsg, wParam, lParam };
    return 1;
}
