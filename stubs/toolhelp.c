/* Stand-in for the phone's toolhelp.dll: a process snapshot of this machine, read from /proc.
   Mono loads it as libtoolhelp.so for ToolHelp.Process ("toolhelp.dll"). Each entry is filled
   as ProcessEntry32 reads it: PID at byte 8, thread count at 20, UTF-16 name at 36. */
#include <ctype.h>
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAX_SNAPSHOTS 16
#define NAME_CHARS 260

typedef struct { int pid, threads; char name[NAME_CHARS]; } entry;
typedef struct { int used, count, next; entry *entries; } snapshot;

static snapshot snapshots[MAX_SNAPSHOTS];

static void read_entry(int pid, entry *e)
{
    char path[64], line[256];
    FILE *f;
    e->pid = pid;
    e->threads = 0;
    e->name[0] = 0;
    snprintf(path, sizeof path, "/proc/%d/comm", pid);
    if ((f = fopen(path, "r"))) {
        if (fgets(e->name, NAME_CHARS, f)) e->name[strcspn(e->name, "\n")] = 0;
        fclose(f);
    }
    snprintf(path, sizeof path, "/proc/%d/status", pid);
    if ((f = fopen(path, "r"))) {
        while (fgets(line, sizeof line, f))
            if (sscanf(line, "Threads: %d", &e->threads) == 1) break;
        fclose(f);
    }
}

/* The handle is the slot number plus one, so it is small and positive; 0 means failure. */
void *CreateToolhelp32Snapshot(int flags, int processid)
{
    int slot, capacity = 256;
    DIR *dir;
    struct dirent *d;
    snapshot *s;
    (void)flags; (void)processid;
    for (slot = 0; slot < MAX_SNAPSHOTS && snapshots[slot].used; slot++) ;
    if (slot == MAX_SNAPSHOTS || !(dir = opendir("/proc"))) return NULL;
    s = &snapshots[slot];
    s->count = s->next = 0;
    s->entries = malloc(capacity * sizeof(entry));
    while ((d = readdir(dir))) {
        if (!isdigit((unsigned char)d->d_name[0])) continue;
        if (s->count == capacity) s->entries = realloc(s->entries, (capacity *= 2) * sizeof(entry));
        read_entry(atoi(d->d_name), &s->entries[s->count++]);
    }
    closedir(dir);
    s->used = 1;
    return (void *)(long)(slot + 1);
}

static snapshot *find(void *handle)
{
    long slot = (long)handle - 1;
    return slot >= 0 && slot < MAX_SNAPSHOTS && snapshots[slot].used ? &snapshots[slot] : NULL;
}

static void put_int(unsigned char *pe, int offset, int value)
{
    memcpy(pe + offset, &value, 4);
}

static int fill(snapshot *s, unsigned char *pe)
{
    entry *e;
    int i;
    if (!s || s->next >= s->count) return 0;
    e = &s->entries[s->next++];
    memset(pe + 4, 0, 560);
    put_int(pe, 8, e->pid);
    put_int(pe, 20, e->threads);
    for (i = 0; e->name[i] && i < NAME_CHARS - 1; i++) {
        pe[36 + 2 * i] = (unsigned char)e->name[i];
        pe[37 + 2 * i] = 0;
    }
    return 1;
}

int Process32First(void *handle, unsigned char *pe)
{
    snapshot *s = find(handle);
    if (s) s->next = 0;
    return fill(s, pe);
}

int Process32Next(void *handle, unsigned char *pe)
{
    return fill(find(handle), pe);
}

int CloseToolhelp32Snapshot(void *handle)
{
    snapshot *s = find(handle);
    if (!s) return 0;
    free(s->entries);
    s->entries = NULL;
    s->used = 0;
    return 1;
}
