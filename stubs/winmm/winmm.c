/*
 * Stand-in for Windows' winmm.dll, built as libwinmm.so beside WestWorld.exe so that Mono
 * resolves MultimediaTimer's `Declare ... Lib "winmm.dll"` to it. Only the two functions the
 * program calls: timeSetEvent starts a thread that calls the callback every interval (once
 * unless the mode asks for a periodic event), and timeKillEvent ends that thread. Windows ends
 * the thread when the process ends; Mono instead waits for every thread that has called into
 * it, so the thread also ends once the runtime starts shutting down.
 */
#include <dlfcn.h>
#include <pthread.h>
#include <stdlib.h>
#include <time.h>

#define TIME_PERIODIC 1
#define TIMERR_NOERROR 0
#define MMSYSERR_INVALPARAM 11

/* The callback as MultimediaTimer's TimeProc delegate declares it. */
typedef void (*time_proc)(int id, int msg, int user, int param1, int param2);

struct timer {
    int id;
    int interval;
    int mode;
    int user;
    time_proc proc;
    volatile int killed;
    pthread_t thread;
    struct timer *next;
};

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static struct timer *timers;
static int next_id = 1;
static int (*runtime_is_shutting_down)(void);

static void *run(void *arg)
{
    struct timer *t = arg;
    struct timespec due;
    clock_gettime(CLOCK_MONOTONIC, &due);
    do {
        due.tv_nsec += (long)t->interval * 1000000L;
        due.tv_sec += due.tv_nsec / 1000000000L;
        due.tv_nsec %= 1000000000L;
        while (clock_nanosleep(CLOCK_MONOTONIC, TIMER_ABSTIME, &due, NULL) != 0 && !t->killed)
            ;
        if (t->killed || (runtime_is_shutting_down != NULL && runtime_is_shutting_down()))
            break;
        t->proc(t->id, 0, t->user, 0, 0);
    } while ((t->mode & TIME_PERIODIC) && !t->killed);
    return NULL;
}

int timeSetEvent(int interval, int resolution, time_proc proc, int user, int mode)
{
    (void)resolution;
    if (interval <= 0 || proc == NULL)
        return 0;
    struct timer *t = calloc(1, sizeof *t);
    if (t == NULL)
        return 0;
    t->interval = interval;
    t->mode = mode;
    t->user = user;
    t->proc = proc;
    pthread_mutex_lock(&lock);
    if (runtime_is_shutting_down == NULL)
        runtime_is_shutting_down = (int (*)(void))dlsym(RTLD_DEFAULT, "mono_runtime_is_shutting_down");
    t->id = next_id++;
    if (pthread_create(&t->thread, NULL, run, t) != 0) {
        pthread_mutex_unlock(&lock);
        free(t);
        return 0;
    }
    t->next = timers;
    timers = t;
    pthread_mutex_unlock(&lock);
    return t->id;
}

int timeKillEvent(int id)
{
    struct timer **p, *t = NULL;
    pthread_mutex_lock(&lock);
    for (p = &timers; *p != NULL; p = &(*p)->next) {
        if ((*p)->id == id) {
            t = *p;
            *p = t->next;
            break;
        }
    }
    pthread_mutex_unlock(&lock);
    if (t == NULL)
        return MMSYSERR_INVALPARAM;
    t->killed = 1;
    /* A callback that kills its own timer cannot wait for itself. */
    if (pthread_equal(t->thread, pthread_self())) {
        pthread_detach(t->thread);
        return TIMERR_NOERROR;
    }
    pthread_join(t->thread, NULL);
    free(t);
    return TIMERR_NOERROR;
}
