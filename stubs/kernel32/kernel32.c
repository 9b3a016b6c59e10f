/* Stand-in for the kernel32 calls of Form1 (CreateFileA, ReadFile, WriteFile, CloseHandle) where
 * Windows is missing. A raw drive \\.\X: is the file that the drive table names for X: (the
 * text file in WIN32_DRIVES, one drive a line: DeviceID DriveType File); an unknown drive or a
 * missing file is an empty drive. */
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

#define GENERIC_READ 0x80000000u
#define GENERIC_WRITE 0x40000000u
#define INVALID_HANDLE_VALUE ((intptr_t)-1)

intptr_t CreateFileA(const char *name, uint32_t access, int share, void *security,
                     int creation, int flags, int template_file)
{
    char line[4096], id[64], type[64], path[4000];
    const char *table = getenv("WIN32_DRIVES");
    FILE *f;
    int fd = -1, mode;

    if (strncmp(name, "\\\\.\\", 4) != 0 || !table || !(f = fopen(table, "r")))
        return INVALID_HANDLE_VALUE;
    mode = (access & GENERIC_READ) && (access & GENERIC_WRITE) ? O_RDWR
         : (access & GENERIC_WRITE) ? O_WRONLY : O_RDONLY;
    while (fd < 0 && fgets(line, sizeof line, f))
        if (sscanf(line, "%63s %63s %3999[^\r\n]", id, type, path) == 3 && strcasecmp(id, name + 4) == 0)
            fd = open(path, mode);
    fclose(f);
    return fd < 0 ? INVALID_HANDLE_VALUE : fd;
}

/* Moves count bytes between the drive and buffer; TRUE only when all of them moved. */
static int Transfer(intptr_t handle, unsigned char *buffer, int count, int *done, int writing)
{
    ssize_t n = 1;
    for (*done = 0; *done < count && n > 0; *done += n)
        if ((n = writing ? write((int)handle, buffer + *done, count - *done)
                         : read((int)handle, buffer + *done, count - *done)) < 0)
            n = 0;
    return *done == count;
}

int ReadFile(intptr_t handle, unsigned char *buffer, int count, int *done, void *overlapped)
{
    return Transfer(handle, buffer, count, done, 0);
}

int WriteFile(intptr_t handle, unsigned char *buffer, int count, int *done, void *overlapped)
{
    return Transfer(handle, buffer, count, done, 1);
}

long CloseHandle(intptr_t handle)
{
    return close((int)handle) == 0;
}
