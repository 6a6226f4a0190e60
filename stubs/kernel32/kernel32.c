/*
 * Stand-in for the kernel32 change-notification calls of 005_Service's monitor task
 * (modGlobal.vb: FindFirstChangeNotificationA, FindNextChangeNotification, WaitForSingleObject,
 * FindCloseChangeNotification), which Linux lacks. Built as libkernel32.so beside
 * MascotDaemonEngine.exe, it is the library Mono loads for the code's Lib "kernel32", on inotify:
 * a handle is signalled once a change that the filter names happens in the folder (or, with
 * bWatchSubtree, in any folder below it) and stays signalled until FindNextChangeNotification.
 */
#define _GNU_SOURCE
#include <dirent.h>
#include <errno.h>
#include <limits.h>
#include <poll.h>
#include <stdint.h>
#include <stdio.h>
#include <pthread.h>
#include <stdlib.h>
#include <string.h>
#include <sys/inotify.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>

#define INVALID_HANDLE_VALUE (-1)
#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 0x102
#define WAIT_FAILED (-1)
#define INFINITE 0xFFFFFFFFu
#define MAX_HANDLES 1024

/* FILE_NOTIFY_CHANGE_* as declared in modGlobal.vb */
#define CHANGE_FILE_NAME 0x1
#define CHANGE_DIR_NAME 0x2
#define CHANGE_ATTRIBUTES 0x4
#define CHANGE_SIZE 0x8
#define CHANGE_LAST_WRITE 0x10
#define CHANGE_LAST_ACCESS 0x20
#define CHANGE_CREATION 0x40
#define CHANGE_SECURITY 0x100

struct dirwatch { int wd; char *path; };
struct notify {
    int used, subtree, signalled;
    unsigned filter;
    struct dirwatch *dirs;
    int ndirs, cap;
};

static struct notify handles[MAX_HANDLES]; /* indexed by the inotify descriptor */
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static uint32_t inotify_mask(unsigned filter)
{
    uint32_t m = 0;
    if (filter & (CHANGE_FILE_NAME | CHANGE_DIR_NAME)) m |= IN_CREATE | IN_DELETE | IN_MOVED_FROM | IN_MOVED_TO;
    if (filter & (CHANGE_ATTRIBUTES | CHANGE_SECURITY)) m |= IN_ATTRIB;
    if (filter & (CHANGE_SIZE | CHANGE_LAST_WRITE)) m |= IN_MODIFY | IN_CLOSE_WRITE;
    if (filter & CHANGE_LAST_ACCESS) m |= IN_ACCESS;
    if (filter & CHANGE_CREATION) m |= IN_CREATE;
    return m;
}

/* whether one event is a change the filter asks for */
static int matches(unsigned filter, const struct inotify_event *ev)
{
    uint32_t names = IN_CREATE | IN_DELETE | IN_MOVED_FROM | IN_MOVED_TO;
    if (ev->mask & names)
        if (filter & ((ev->mask & IN_ISDIR) ? CHANGE_DIR_NAME : CHANGE_FILE_NAME)) return 1;
    if ((ev->mask & IN_CREATE) && (filter & CHANGE_CREATION)) return 1;
    if ((ev->mask & IN_ATTRIB) && (filter & (CHANGE_ATTRIBUTES | CHANGE_SECURITY))) return 1;
    if ((ev->mask & (IN_MODIFY | IN_CLOSE_WRITE)) && (filter & (CHANGE_SIZE | CHANGE_LAST_WRITE))) return 1;
    if ((ev->mask & IN_ACCESS) && (filter & CHANGE_LAST_ACCESS)) return 1;
    return 0;
}

/* watches one folder and, for a subtree watch, every folder below it */
static void add_dir(int fd, struct notify *n, const char *path)
{
    int wd = inotify_add_watch(fd, path, inotify_mask(n->filter) | (n->subtree ? IN_CREATE | IN_MOVED_TO : 0) | IN_ONLYDIR);
    if (wd < 0) return;
    if (n->ndirs == n->cap) {
        n->cap = n->cap ? n->cap * 2 : 16;
        n->dirs = realloc(n->dirs, n->cap * sizeof *n->dirs);
    }
    n->dirs[n->ndirs].wd = wd;
    n->dirs[n->ndirs++].path = strdup(path);
    if (!n->subtree) return;
    DIR *d = opendir(path);
    if (!d) return;
    struct dirent *e;
    while ((e = readdir(d)) != NULL) {
        if (!strcmp(e->d_name, ".") || !strcmp(e->d_name, "..")) continue;
        char sub[PATH_MAX];
        struct stat st;
        snprintf(sub, sizeof sub, "%s/%s", path, e->d_name);
        if (lstat(sub, &st) == 0 && S_ISDIR(st.st_mode)) add_dir(fd, n, sub);
    }
    closedir(d);
}

static const char *dir_of(struct notify *n, int wd)
{
    for (int i = 0; i < n->ndirs; i++)
        if (n->dirs[i].wd == wd) return n->dirs[i].path;
    return NULL;
}

int FindFirstChangeNotificationA(const char *lpPathName, int bWatchSubtree, unsigned dwNotifyFilter)
{
    char path[PATH_MAX];
    struct stat st;
    if (!lpPathName || strlen(lpPathName) >= sizeof path) return INVALID_HANDLE_VALUE;
    strcpy(path, lpPathName);
    for (char *p = path; *p; p++)
        if (*p == '\\') *p = '/';
    size_t len = strlen(path);
    while (len > 1 && path[len - 1] == '/') path[--len] = 0;
    if (stat(path, &st) != 0 || !S_ISDIR(st.st_mode)) return INVALID_HANDLE_VALUE;
    int fd = inotify_init1(IN_NONBLOCK | IN_CLOEXEC);
    if (fd < 0) return INVALID_HANDLE_VALUE;
    if (fd >= MAX_HANDLES) { close(fd); return INVALID_HANDLE_VALUE; }
    pthread_mutex_lock(&lock);
    struct notify *n = &handles[fd];
    memset(n, 0, sizeof *n);
    n->used = 1;
    n->subtree = bWatchSubtree != 0;
    n->filter = dwNotifyFilter;
    add_dir(fd, n, path);
    int ok = n->ndirs > 0;
    pthread_mutex_unlock(&lock);
    if (!ok) { handles[fd].used = 0; close(fd); return INVALID_HANDLE_VALUE; }
    return fd;
}

/* reads the queued events; returns whether any is a change the handle waits for */
static int drain(int fd, struct notify *n)
{
    char buf[16384] __attribute__((aligned(__alignof__(struct inotify_event))));
    int hit = 0;
    ssize_t len;
    while ((len = read(fd, buf, sizeof buf)) > 0) {
        for (char *p = buf; p < buf + len;) {
            struct inotify_event *ev = (struct inotify_event *)p;
            if (matches(n->filter, ev)) hit = 1;
            if (n->subtree && (ev->mask & IN_ISDIR) && (ev->mask & (IN_CREATE | IN_MOVED_TO)) && ev->len) {
                const char *parent = dir_of(n, ev->wd);
                if (parent) {
                    char sub[PATH_MAX];
                    snprintf(sub, sizeof sub, "%s/%s", parent, ev->name);
                    add_dir(fd, n, sub);
                }
            }
            p += sizeof *ev + ev->len;
        }
    }
    return hit;
}

int WaitForSingleObject(int hHandle, unsigned dwMilliseconds)
{
    if (hHandle < 0 || hHandle >= MAX_HANDLES || !handles[hHandle].used) return WAIT_FAILED;
    struct notify *n = &handles[hHandle];
    struct timespec t0, t;
    clock_gettime(CLOCK_MONOTONIC, &t0);
    for (;;) {
        pthread_mutex_lock(&lock);
        if (!n->signalled && drain(hHandle, n)) n->signalled = 1;
        int s = n->signalled;
        pthread_mutex_unlock(&lock);
        if (s) return WAIT_OBJECT_0;
        int left = -1;
        if (dwMilliseconds != INFINITE) {
            clock_gettime(CLOCK_MONOTONIC, &t);
            long spent = (t.tv_sec - t0.tv_sec) * 1000 + (t.tv_nsec - t0.tv_nsec) / 1000000;
            if (spent >= (long)dwMilliseconds) return WAIT_TIMEOUT;
            left = (int)(dwMilliseconds - spent);
        }
        struct pollfd pfd = { hHandle, POLLIN, 0 };
        if (poll(&pfd, 1, left) < 0 && errno != EINTR) return WAIT_FAILED;
    }
}

int FindNextChangeNotification(int hChangeHandle)
{
    if (hChangeHandle < 0 || hChangeHandle >= MAX_HANDLES || !handles[hChangeHandle].used) return 0;
    pthread_mutex_lock(&lock);
    handles[hChangeHandle].signalled = 0;
    pthread_mutex_unlock(&lock);
    return 1;
}

int FindCloseChangeNotification(int hChangeHandle)
{
    if (hChangeHandle < 0 || hChangeHandle >= MAX_HANDLES || !handles[hChangeHandle].used) return 0;
    pthread_mutex_lock(&lock);
    struct notify *n = &handles[hChangeHandle];
    for (int i = 0; i < n->ndirs; i++) free(n->dirs[i].path);
    free(n->dirs);
    memset(n, 0, sizeof *n);
    close(hChangeHandle);
    pthread_mutex_unlock(&lock);
    return 1;
}
