/*
 * Stand-in for the kernel32.dll functions the engine declares (Service modGlobal.vb):
 * FindFirstChangeNotificationA (the Declare's alias), FindNextChangeNotification, FindCloseChangeNotification and
 * WaitForSingleObject, done on Linux with inotify. A handle is signalled by a change that fits
 * the notify filter and stays so until FindNextChangeNotification; with bWatchSubtree the
 * subfolders are watched too (new ones as they appear). Mono finds it through a dllmap.
 */
#define _GNU_SOURCE
#include <sys/inotify.h>
#include <poll.h>
#include <stdio.h>
#include <unistd.h>
#include <limits.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>
#include <dirent.h>
#include <time.h>
#include <pthread.h>

#define MAXW 256
#define BASE 0x100                       /* handle = BASE + slot: never 0, 1 or -1 */
#define INVALID_HANDLE_VALUE (-1)
#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 258
#define WAIT_FAILED (-1)

struct watch { int fd, subtree, filter, signalled; char **dirs; int ndirs; };
static struct watch w[MAXW];
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static struct watch *get(int h) {
    int i = h - BASE;
    return (i >= 0 && i < MAXW && w[i].fd > 0) ? &w[i] : NULL;
}

static uint32_t mask_of(int f) {
    uint32_t m = 0;
    if (f & 0x43) m |= IN_CREATE | IN_DELETE | IN_MOVED_FROM | IN_MOVED_TO; /* file/dir name, creation */
    if (f & 0x104) m |= IN_ATTRIB;                                          /* attributes, security */
    if (f & 0x18) m |= IN_MODIFY | IN_CLOSE_WRITE;                          /* size, last write */
    if (f & 0x20) m |= IN_ACCESS;                                           /* last access */
    return m;
}

/* adds a watch on dir (and, for a subtree, on every folder below it) */
static void add_dir(struct watch *x, const char *dir) {
    int wd = inotify_add_watch(x->fd, dir, mask_of(x->filter) | IN_CREATE | IN_MOVED_TO | IN_ONLYDIR);
    if (wd < 0) return;
    if (wd >= x->ndirs) {
        x->dirs = realloc(x->dirs, (wd + 16) * sizeof(char *));
        memset(x->dirs + x->ndirs, 0, (wd + 16 - x->ndirs) * sizeof(char *));
        x->ndirs = wd + 16;
    }
    free(x->dirs[wd]);
    x->dirs[wd] = strdup(dir);
    if (!x->subtree) return;
    DIR *d = opendir(dir);
    struct dirent *e;
    char p[PATH_MAX];
    while (d && (e = readdir(d))) {
        if (e->d_type != DT_DIR || !strcmp(e->d_name, ".") || !strcmp(e->d_name, "..")) continue;
        snprintf(p, sizeof p, "%s/%s", dir, e->d_name);
        add_dir(x, p);
    }
    if (d) closedir(d);
}

int FindFirstChangeNotificationA(const char *path, int subtree, int filter) {
    int fd = inotify_init1(IN_NONBLOCK | IN_CLOEXEC), i, h = INVALID_HANDLE_VALUE;
    if (fd < 0) return INVALID_HANDLE_VALUE;
    pthread_mutex_lock(&lock);
    for (i = 0; i < MAXW && w[i].fd > 0; i++) ;
    if (i < MAXW) {
        w[i] = (struct watch){ fd, subtree != 0, filter, 0, NULL, 0 };
        add_dir(&w[i], path);
        if (w[i].ndirs) h = BASE + i;
        else w[i].fd = 0;                 /* the folder could not be watched */
    }
    pthread_mutex_unlock(&lock);
    if (h == INVALID_HANDLE_VALUE) close(fd);
    return h;
}

/* reads the queued events; a fitting one signals the handle */
static void drain(struct watch *x) {
    char buf[8192] __attribute__((aligned(__alignof__(struct inotify_event))));
    ssize_t len;
    char p[PATH_MAX];
    while ((len = read(x->fd, buf, sizeof buf)) > 0) {
        for (char *q = buf; q < buf + len; q += sizeof(struct inotify_event) + ((struct inotify_event *)q)->len) {
            struct inotify_event *e = (struct inotify_event *)q;
            int isdir = (e->mask & IN_ISDIR) != 0, f = x->filter;
            if (isdir && x->subtree && (e->mask & (IN_CREATE | IN_MOVED_TO)) && e->wd < x->ndirs && x->dirs[e->wd]) {
                snprintf(p, sizeof p, "%s/%s", x->dirs[e->wd], e->name);
                add_dir(x, p);
            }
            if (e->mask & (IN_CREATE | IN_DELETE | IN_MOVED_FROM | IN_MOVED_TO))
                x->signalled |= isdir ? (f & 0x42) != 0 : (f & 0x41) != 0;
            else
                x->signalled |= (e->mask & (mask_of(f) | IN_Q_OVERFLOW)) != 0;  /* lost events count as a change */
        }
    }
}

int WaitForSingleObject(int h, int ms) {
    struct watch *x = get(h);
    struct timespec t0, t1;
    if (!x) return WAIT_FAILED;
    clock_gettime(CLOCK_MONOTONIC, &t0);
    for (;;) {
        drain(x);
        if (x->signalled) return WAIT_OBJECT_0;
        int left = ms;                    /* ms = -1 (INFINITE) waits for good */
        if (ms != -1) {
            clock_gettime(CLOCK_MONOTONIC, &t1);
            left = ms - (int)((t1.tv_sec - t0.tv_sec) * 1000 + (t1.tv_nsec - t0.tv_nsec) / 1000000);
            if (left <= 0) return WAIT_TIMEOUT;
        }
        struct pollfd pf = { x->fd, POLLIN, 0 };
        poll(&pf, 1, left);
    }
}

int FindNextChangeNotification(int h) {
    struct watch *x = get(h);
    if (!x) return 0;
    x->signalled = 0;                     /* changes still queued signal it again */
    return 1;
}

int FindCloseChangeNotification(int h) {
    struct watch *x = get(h);
    if (!x) return 0;
    pthread_mutex_lock(&lock);
    close(x->fd);
    for (int i = 0; i < x->ndirs; i++) free(x->dirs[i]);
    free(x->dirs);
    x->fd = 0;
    pthread_mutex_unlock(&lock);
    return 1;
}
