/* Stand-in for the four URL cache functions of Windows' wininet.dll that modIE imports,
 * built off Windows as libwininet.so beside the exe. The cache is the file "index" in the
 * folder that the environment variable WININET_CACHE names: one entry a line, as
 * URL <tab> local file (may be empty) <tab> last access time (Unix seconds).
 * Errors are reported through errno, which Mono reads for SetLastError. */
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_NO_MORE_ITEMS 259

typedef struct { uint32_t dwLowDateTime, dwHighDateTime; } FILETIME;

typedef struct {
    uint32_t dwStructSize;
    char *lpszSourceUrlName;
    char *lpszLocalFileName;
    uint32_t CacheEntryType, dwUseCount, dwHitRate, dwSizeLow, dwSizeHigh;
    FILETIME LastModifiedTime, ExpireTime, LastAccessTime, LastSyncTime;
    char *lpHeaderInfo;
    uint32_t dwHeaderInfoSize;
    char *lpszFileExtension;
    uint32_t dwReserved;
} INTERNET_CACHE_ENTRY_INFOA;

typedef struct { char *url, *file; long long atime; } entry;
typedef struct { entry *e; int count, next; } search;

static char *index_path(char *path, size_t len, const char *suffix)
{
    const char *dir = getenv("WININET_CACHE");
    snprintf(path, len, "%s/index%s", dir ? dir : ".", suffix);
    return path;
}

/* Reads every entry of the index; a missing index is an empty cache. */
static int load(entry **out)
{
    char path[4096];
    FILE *f = fopen(index_path(path, sizeof path, ""), "r");
    char *line = NULL;
    size_t cap = 0;
    int n = 0;
    *out = NULL;
    if (!f) return 0;
    while (getline(&line, &cap, f) > 0) {
        char *rest = line, *url, *file, *atime;
        line[strcspn(line, "\n")] = 0;
        url = strsep(&rest, "\t");
        file = strsep(&rest, "\t");
        atime = strsep(&rest, "\t");
        if (!*url) continue;
        *out = realloc(*out, (n + 1) * sizeof(entry));
        (*out)[n].url = strdup(url);
        (*out)[n].file = file && *file ? strdup(file) : NULL;
        (*out)[n].atime = atime ? atoll(atime) : 0;
        n++;
    }
    free(line);
    fclose(f);
    return n;
}

/* Fills the caller's buffer with the entry and its strings, or reports the size needed. */
static int fill(const entry *e, void *buf, int *size)
{
    INTERNET_CACHE_ENTRY_INFOA *info = buf;
    size_t lurl = strlen(e->url) + 1, lfile = e->file ? strlen(e->file) + 1 : 0;
    int needed = (int)(sizeof *info + lurl + lfile);
    unsigned long long ft = ((unsigned long long)e->atime + 11644473600ULL) * 10000000ULL;
    if (!buf || *size < needed) {
        *size = needed;
        errno = ERROR_INSUFFICIENT_BUFFER;
        return 0;
    }
    memset(info, 0, sizeof *info);
    info->dwStructSize = sizeof *info;
    info->lpszSourceUrlName = memcpy((char *)(info + 1), e->url, lurl);
    if (e->file) info->lpszLocalFileName = memcpy((char *)(info + 1) + lurl, e->file, lfile);
    info->LastAccessTime.dwLowDateTime = (uint32_t)ft;
    info->LastAccessTime.dwHighDateTime = (uint32_t)(ft >> 32);
    *size = needed;
    errno = 0;
    return 1;
}

/* The pattern is not used: the callers pass "" for every entry. */
search *FindFirstUrlCacheEntryA(const char *pattern, void *buf, int *size)
{
    search *s = calloc(1, sizeof *s);
    (void)pattern;
    s->count = load(&s->e);
    if (s->count == 0) errno = ERROR_NO_MORE_ITEMS;
    if (s->count == 0 || !fill(&s->e[0], buf, size)) {
        int err = errno;
        free(s->e);
        free(s);
        errno = err;
        return NULL;
    }
    s->next = 1;
    return s;
}

int FindNextUrlCacheEntryA(search *s, void *buf, int *size)
{
    if (s->next >= s->count) {
        errno = ERROR_NO_MORE_ITEMS;
        return 0;
    }
    if (!fill(&s->e[s->next], buf, size)) return 0;
    s->next++;
    return 1;
}

/* Ends a search that FindFirstUrlCacheEntryA began. */
int FindCloseUrlCache(search *s)
{
    for (int i = 0; i < s->count; i++) {
        free(s->e[i].url);
        free(s->e[i].file);
    }
    free(s->e);
    free(s);
    errno = 0;
    return 1;
}

/* Removes the entry from the index and deletes its local file. */
int DeleteUrlCacheEntryA(const char *url)
{
    char path[4096], newpath[4096];
    entry *e;
    int n = load(&e), found = 0;
    FILE *f = fopen(index_path(newpath, sizeof newpath, ".new"), "w");
    if (!f) return 0;
    for (int i = 0; i < n; i++) {
        if (!found && strcmp(e[i].url, url) == 0) {
            found = 1;
            if (e[i].file) unlink(e[i].file);
        } else {
            fprintf(f, "%s\t%s\t%lld\n", e[i].url, e[i].file ? e[i].file : "", e[i].atime);
        }
        free(e[i].url);
        free(e[i].file);
    }
    free(e);
    fclose(f);
    rename(newpath, index_path(path, sizeof path, ""));
    errno = found ? 0 : ERROR_FILE_NOT_FOUND;
    return found;
}
