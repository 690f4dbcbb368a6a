/*
 * Stand-in for the four kernel32.dll functions that FileSystemClass declares (FindFirstFile,
 * FindNextFile, FindClose, FormatMessageA), for Mono on Linux, where kernel32.dll is not to be
 * had. The service's exe config maps kernel32.dll to this library.
 *
 * FindFirstFile lists every entry of the folder ("." and ".." included) in name order, as NTFS
 * gives them, whose name matches the pattern, case-insensitively, with its directory bit, times and size in WIN32_FIND_DATA as
 * FileSystemClass marshals it (one byte per character). A folder that can't be opened gives
 * INVALID_HANDLE_VALUE with errno set, which Marshal.GetLastWin32Error reads; FormatMessageA
 * gives the system's text for that number. Paths may use '\' as the separator.
 */
#define _GNU_SOURCE
#include <dirent.h>
#include <errno.h>
#include <fnmatch.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define MAX_PATH 260
#define FILE_ATTRIBUTE_READONLY 0x01
#define FILE_ATTRIBUTE_DIRECTORY 0x10
#define FILE_ATTRIBUTE_NORMAL 0x80
#define INVALID_HANDLE_VALUE ((intptr_t)-1)
/* Seconds from 1601-01-01 (FILETIME's start) to 1970-01-01. */
#define EPOCH_DIFFERENCE 11644473600LL

typedef struct {
    int32_t fileAttributes;
    uint32_t creationTime[2];
    uint32_t lastAccessTime[2];
    uint32_t lastWriteTime[2];
    uint32_t fileSizeHigh;
    uint32_t fileSizeLow;
    int32_t reserved0;
    int32_t reserved1;
    char fileName[MAX_PATH];
    char alternateFileName[14];
} WIN32_FIND_DATA;

typedef struct {
    struct dirent **entries;
    int count;
    int next;
    char *folder;
    char *pattern;
} FIND_HANDLE;

int FindClose(intptr_t handle);

static void set_filetime(uint32_t *filetime, struct timespec time)
{
    uint64_t ticks = ((uint64_t)(time.tv_sec + EPOCH_DIFFERENCE)) * 10000000ULL + time.tv_nsec / 100;
    filetime[0] = (uint32_t)ticks;
    filetime[1] = (uint32_t)(ticks >> 32);
}

/* Reads entries until one matches the pattern and fills data; 0 when there are no more. */
static int next_match(FIND_HANDLE *find, WIN32_FIND_DATA *data)
{
    while (find->next < find->count) {
        struct dirent *entry = find->entries[find->next++];
        if (fnmatch(find->pattern, entry->d_name, FNM_CASEFOLD) != 0)
            continue;
        char path[4096];
        struct stat info;
        snprintf(path, sizeof path, "%s/%s", find->folder, entry->d_name);
        /* A link whose target is gone is still an entry of the folder, as Windows lists it. */
        if (stat(path, &info) != 0 && lstat(path, &info) != 0)
            continue;
        memset(data, 0, sizeof *data);
        data->fileAttributes = S_ISDIR(info.st_mode) ? FILE_ATTRIBUTE_DIRECTORY : FILE_ATTRIBUTE_NORMAL;
        if ((info.st_mode & S_IWUSR) == 0)
            data->fileAttributes |= FILE_ATTRIBUTE_READONLY;
        set_filetime(data->creationTime, info.st_ctim);
        set_filetime(data->lastAccessTime, info.st_atim);
        set_filetime(data->lastWriteTime, info.st_mtim);
        data->fileSizeHigh = (uint32_t)((uint64_t)info.st_size >> 32);
        data->fileSizeLow = (uint32_t)info.st_size;
        strncpy(data->fileName, entry->d_name, MAX_PATH - 1);
        return 1;
    }
    errno = ENOENT;
    return 0;
}

intptr_t FindFirstFile(const char *fileName, WIN32_FIND_DATA *data)
{
    FIND_HANDLE *find = calloc(1, sizeof *find);
    char *path = strdup(fileName);
    for (char *c = path; *c; c++)
        if (*c == '\\')
            *c = '/';
    char *slash = strrchr(path, '/');
    if (slash == NULL) {
        find->folder = strdup(".");
        find->pattern = path;
    } else {
        *slash = '\0';
        find->folder = strdup(*path ? path : "/");
        find->pattern = strdup(slash + 1);
        free(path);
    }
    find->count = scandir(find->folder, &find->entries, NULL, alphasort);
    if (find->count >= 0 && next_match(find, data))
        return (intptr_t)find;
    int error = errno;
    FindClose((intptr_t)find);
    errno = error;
    return INVALID_HANDLE_VALUE;
}

int FindNextFile(intptr_t handle, WIN32_FIND_DATA *data)
{
    return next_match((FIND_HANDLE *)handle, data);
}

int FindClose(intptr_t handle)
{
    FIND_HANDLE *find = (FIND_HANDLE *)handle;
    for (int i = 0; i < find->count; i++)
        free(find->entries[i]);
    free(find->entries);
    free(find->folder);
    free(find->pattern);
    free(find);
    return 1;
}

int FormatMessageA(int flags, void **source, int messageId, int languageId, char *buffer, int size,
                   void **arguments)
{
    snprintf(buffer, size, "%s", strerror(messageId));
    return (int)strlen(buffer);
}
