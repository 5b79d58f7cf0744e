/* Stand-in for the Windows kernel32 calls that the viewer declares: ini files are read for
 * real; the system folder is the one named by the environment variable ZALRATIX_SYSTEM_DIR;
 * long path names are the names as given (there are no short names here); modules are not
 * loaded, and memory moves are memmove. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static int copy_out(char *dest, int size, const char *src)
{
    int n;
    if (size <= 0) return 0;
    n = (int)strlen(src);
    if (n > size - 1) n = size - 1;
    memcpy(dest, src, (size_t)n);
    dest[n] = 0;
    return n;
}

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

int GetPrivateProfileString(const char *app, const char *key, const char *def,
                            char *ret, int size, const char *file)
{
    char line[4096], *p, *eq, *name, *value;
    int in_section = 0;
    FILE *f = file ? fopen(file, "r") : NULL;
    if (f && app && key) {
        while (fgets(line, sizeof line, f)) {
            p = trim(line);
            if (*p == '[') {
                char *close = strchr(p, ']');
                if (close) *close = 0;
                in_section = strcasecmp(trim(p + 1), app) == 0;
            } else if (in_section && *p != ';' && (eq = strchr(p, '='))) {
                *eq = 0;
                name = trim(p);
                value = trim(eq + 1);
                if (strcasecmp(name, key) == 0) {
                    fclose(f);
                    return copy_out(ret, size, value);
                }
            }
        }
    }
    if (f) fclose(f);
    return copy_out(ret, size, def ? def : "");
}

int GetSystemDirectory(char *buf, int size)
{
    const char *dir = getenv("ZALRATIX_SYSTEM_DIR");
    return copy_out(buf, size, dir ? dir : "");
}

int GetLongPathNameA(const char *shortpath, char *longpath, int size)
{
    if (!shortpath) return 0;
    if ((int)strlen(shortpath) >= size) return (int)strlen(shortpath) + 1;
    return copy_out(longpath, size, shortpath);
}

/* Modules are not loaded: each name gets a small handle, which FreeLibrary accepts. */
int LoadLibraryExA(const char *name, int file, int flags)
{
    (void)file;
    (void)flags;
    return name && *name ? 1 : 0;
}

int FreeLibrary(int module)
{
    return module != 0;
}

void RtlMoveMemory(void *dest, const void *src, int length)
{
    if (length > 0) memmove(dest, src, (size_t)length);
}
