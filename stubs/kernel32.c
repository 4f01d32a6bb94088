/* Stand-in for kernel32's GetPrivateProfileStringA, the one call that IniFile.ReadValue makes.
   Mono maps "kernel32.dll" to "__Internal", so this library is loaded with LD_PRELOAD.
   The parsing is handed on to libinih; section and key match without regard to case. */
#include <ini.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

struct lookup { const char *section, *key; char *value; };

static int handler(void *user, const char *section, const char *name, const char *value)
{
    struct lookup *l = user;
    if (!l->value && strcasecmp(section, l->section) == 0 && strcasecmp(name, l->key) == 0)
        l->value = strdup(value);
    return 1;
}

unsigned int GetPrivateProfileStringA(const char *section, const char *key, const char *deflt,
                                      char *returned, unsigned int size, const char *fileName)
{
    struct lookup l = { section, key, NULL };
    char *path = strdup(fileName), *p;
    for (p = path; *p; p++)
        if (*p == '\\') *p = '/';
    ini_parse(path, handler, &l);
    free(path);
    const char *value = l.value ? l.value : (deflt ? deflt : "");
    unsigned int n = 0;
    if (size > 0) {
        n = strlen(value);
        if (n > size - 1) n = size - 1;
        memcpy(returned, value, n);
        returned[n] = '\0';
    }
    free(l.value);
    return n;
}
