/* Stand-in for the module driver's native library morphprg: neither the driver nor the
   module hardware can be had here. The attached modules are read anew on each call from the
   environment variable MORPHPRG_MODULES, entries "Name=Serial" separated by ";". Programming
   reads the whole file and reports it on stderr; nothing reaches any hardware. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

enum { SUCCESS, INVALID_INDEX, BUFFER_TOO_SMALL, DEVICE_NOT_FOUND, DEVICE_ALREADY_OPEN,
       TOO_MANY_OPEN, INVALID_HANDLE, DEVICE_UNPLUGGED, FILE_NOT_READABLE, FILE_EMPTY };

static const char *messages[] = {
    "success", "index out of range", "buffer too small", "device not found",
    "device already open", "too many devices open", "invalid handle",
    "device no longer attached", "file can't be read", "file is empty"};

#define MAX_TEXT 256
#define MAX_OPEN 64

static struct { int handle; char name[MAX_TEXT], serial[MAX_TEXT]; } opened[MAX_OPEN];
static int next_handle = 1;

/* Copies the index-th module of MORPHPRG_MODULES into name and serial; 0 when there is none. */
static int module_at(int index, char *name, char *serial)
{
    const char *p = getenv("MORPHPRG_MODULES");
    int found = 0;
    while (p && *p) {
        size_t len = strcspn(p, ";");
        const char *eq = memchr(p, '=', len);
        if (eq && eq > p && (size_t)(eq - p) < MAX_TEXT && len - (eq - p) <= MAX_TEXT) {
            if (found++ == index) {
                memcpy(name, p, eq - p);
                name[eq - p] = '\0';
                memcpy(serial, eq + 1, len - (eq - p) - 1);
                serial[len - (eq - p) - 1] = '\0';
                return 1;
            }
        }
        p += len;
        if (*p == ';')
            p++;
    }
    return 0;
}

static int is_attached(const char *name, const char *serial)
{
    char n[MAX_TEXT], s[MAX_TEXT];
    for (int i = 0; module_at(i, n, s); i++)
        if (strcmp(n, name) == 0 && strcmp(s, serial) == 0)
            return 1;
    return 0;
}

static int copy_out(const char *text, char *buffer, int size)
{
    if (size <= 0 || strlen(text) >= (size_t)size)
        return BUFFER_TOO_SMALL;
    strcpy(buffer, text);
    return SUCCESS;
}

/* The slot of an open handle, or -1. */
static int slot_of(int handle)
{
    for (int i = 0; i < MAX_OPEN; i++)
        if (handle != 0 && opened[i].handle == handle)
            return i;
    return -1;
}

/* INVALID_HANDLE or DEVICE_UNPLUGGED when the handle can't be used, else SUCCESS. */
static int check_handle(int handle)
{
    int i = slot_of(handle);
    if (i < 0)
        return INVALID_HANDLE;
    return is_attached(opened[i].name, opened[i].serial) ? SUCCESS : DEVICE_UNPLUGGED;
}

int GetNumMorphICDevices(long long *count)
{
    char n[MAX_TEXT], s[MAX_TEXT];
    *count = 0;
    while (module_at((int)*count, n, s))
        (*count)++;
    return SUCCESS;
}

int GetMorphICDeviceName(int index, char *name, int size)
{
    char n[MAX_TEXT], s[MAX_TEXT];
    if (index < 0 || !module_at(index, n, s))
        return INVALID_INDEX;
    return copy_out(n, name, size);
}

int GetNumMorphICDeviceSerialNumbers(const char *name, long long *count)
{
    char n[MAX_TEXT], s[MAX_TEXT];
    *count = 0;
    for (int i = 0; module_at(i, n, s); i++)
        if (strcmp(n, name) == 0)
            (*count)++;
    return *count > 0 ? SUCCESS : DEVICE_NOT_FOUND;
}

int GetMorphICDeviceSerialNumber(const char *name, int index, char *serial, int size)
{
    char n[MAX_TEXT], s[MAX_TEXT];
    int found = 0;
    for (int i = 0; module_at(i, n, s); i++)
        if (strcmp(n, name) == 0 && found++ == index)
            return copy_out(s, serial, size);
    return found > 0 ? INVALID_INDEX : DEVICE_NOT_FOUND;
}

int OpenSpecifiedMorphICDevice(const char *name, const char *serial, long long *handle)
{
    int free_slot = -1;
    if (!is_attached(name, serial))
        return DEVICE_NOT_FOUND;
    for (int i = 0; i < MAX_OPEN; i++) {
        if (opened[i].handle == 0) {
            if (free_slot < 0)
                free_slot = i;
        } else if (strcmp(opened[i].name, name) == 0 && strcmp(opened[i].serial, serial) == 0) {
            return DEVICE_ALREADY_OPEN;
        }
    }
    if (free_slot < 0)
        return TOO_MANY_OPEN;
    strcpy(opened[free_slot].name, name);
    strcpy(opened[free_slot].serial, serial);
    opened[free_slot].handle = next_handle++;
    *handle = opened[free_slot].handle;
    return SUCCESS;
}

int InitMorphICDevice(int handle)
{
    return check_handle(handle);
}

int ProgramMorphICDevice(int handle, const char *file_name)
{
    char chunk[4096];
    long long bytes = 0;
    size_t got;
    int status = check_handle(handle);
    FILE *file;
    if (status != SUCCESS)
        return status;
    file = fopen(file_name, "rb");
    if (file == NULL)
        return FILE_NOT_READABLE;
    while ((got = fread(chunk, 1, sizeof chunk, file)) > 0)
        bytes += got;
    status = ferror(file) ? FILE_NOT_READABLE : bytes == 0 ? FILE_EMPTY : SUCCESS;
    fclose(file);
    if (status == SUCCESS) {
        int i = slot_of(handle);
        fprintf(stderr, "morphprg: programmed %s(%s) with %s: %lld bytes written\n",
                opened[i].name, opened[i].serial, file_name, bytes);
    }
    return status;
}

/* Frees the module for the next open, even when it is no longer attached. */
int CloseMorphICDevice(int handle)
{
    int status = check_handle(handle);
    if (status != INVALID_HANDLE)
        opened[slot_of(handle)].handle = 0;
    return status;
}

int GetMorphICErrorCodeString(const char *language, int code, char *message, int size)
{
    char text[64];
    (void)language;
    if (code >= 0 && code < (int)(sizeof messages / sizeof messages[0]))
        return copy_out(messages[code], message, size);
    snprintf(text, sizeof text, "unknown status code %d", code);
    return copy_out(text, message, size);
}
