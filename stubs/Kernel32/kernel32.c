/*
 * Stand-in for the four kernel32 change-notification calls Service's monitor tasks make
 * (modGlobal.vb: FindFirstChangeNotificationA, FindNextChangeNotification, WaitForSingleObject,
 * FindCloseChangeNotification). Linux has no such calls; Mono loads this library (libkernel32.so
 * beside the engine) for "kernel32". A handle remembers its folder, whether the sub-folders are
 * watched, and a fingerprint of the names below it; it is signalled once the names differ from
 * the fingerprint taken when it was armed (created or re-armed with FindNextChangeNotification),
 * which is what the filter the service asks for (file and folder names) reports.
 */
#include <dirent.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

#define MAX_HANDLES 256
#define INVALID_HANDLE_VALUE (-1)
#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 258
#define WAIT_FAILED (-1)

typedef struct { char *path; int subtree; unsigned long long print; } watch_t;
static watch_t watches[MAX_HANDLES];

/* order-independent fingerprint: count and sum of a hash of every name (with its folder) */
static unsigned long long fingerprint(const char *path, int subtree, int depth)
{
    unsigned long long sum = 0;
    DIR *d = opendir(path);
    struct dirent *e;
    if (!d) return 0;
    while ((e = readdir(d)) != NULL) {
        unsigned long long h = 1469598103934665603ULL;
        const char *p;
        if (!strcmp(e->d_name, ".") || !strcmp(e->d_name, "..")) continue;
        for (p = path; *p; p++) h = (h ^ (unsigned char)*p) * 1099511628211ULL;
        for (p = e->d_name; *p; p++) h = (h ^ (unsigned char)*p) * 1099511628211ULL;
        sum += h + 1;
        if (subtree && depth < 32 && e->d_type == DT_DIR) {
            size_t n = strlen(path) + strlen(e->d_name) + 2;
            char *sub = malloc(n);
            strcpy(sub, path);
            if (n > 2 && sub[strlen(sub) - 1] != '/') strcat(sub, "/");
            strcat(sub, e->d_name);
            sum += fingerprint(sub, subtree, depth + 1);
            free(sub);
        }
    }
    closedir(d);
    return sum;
}

/* the service passes a folder ending in its separator; handles start at 2 (1 is refused by the caller) */
int FindFirstChangeNotificationA(const char *path, int watchSubtree, int filter)
{
    int i;
    DIR *d = opendir(path);
    if (!d) return INVALID_HANDLE_VALUE;
    closedir(d);
    for (i = 2; i < MAX_HANDLES; i++)
        if (!watches[i].path) {
            watches[i].path = strdup(path);
            watches[i].subtree = watchSubtree;
            watches[i].print = fingerprint(path, watchSubtree, 0);
            return i;
        }
    return INVALID_HANDLE_VALUE;
}

static watch_t *get(int h) { return (h >= 2 && h < MAX_HANDLES && watches[h].path) ? &watches[h] : NULL; }

int FindNextChangeNotification(int h)
{
    watch_t *w = get(h);
    if (!w) return 0;
    w->print = fingerprint(w->path, w->subtree, 0);
    return 1;
}

int WaitForSingleObject(int h, int milliseconds)
{
    watch_t *w = get(h);
    struct timespec step = { 0, 10 * 1000000L };
    int waited = 0;
    if (!w) return WAIT_FAILED;
    for (;;) {
        if (fingerprint(w->path, w->subtree, 0) != w->print) return WAIT_OBJECT_0;
        if (milliseconds >= 0 && waited >= milliseconds) return WAIT_TIMEOUT;
        nanosleep(&step, NULL);
        waited += 10;
    }
}

int FindCloseChangeNotification(int h)
{
    watch_t *w = get(h);
    if (!w) return 0;
    free(w->path);
    w->path = NULL;
    return 1;
}
