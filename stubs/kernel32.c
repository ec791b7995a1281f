/* Stand-in for kernel32 under Mono on Linux: the two ANSI profile functions that myini (MyIni.vb)
 * declares. The INI work is handed on to iniparser (Debian's libiniparser-dev). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>
#include <iniparser/iniparser.h>

/* myini passes the path as Windows writes it, ...\System.ini. */
static char *unix_path(const char *file)
{
    char *path = strdup(file), *c;
    for (c = path; *c; c++)
        if (*c == '\\')
            *c = '/';
    return path;
}

static char *entry(const char *section, const char *key)
{
    char *name = malloc(strlen(section) + strlen(key) + 2);
    sprintf(name, "%s:%s", section, key);
    return name;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buf, int size, const char *file)
{
    char *path = unix_path(file), *name = entry(section, key);
    dictionary *ini = access(path, R_OK) == 0 ? iniparser_load(path) : NULL;
    const char *value = def ? def : "";
    int len;
    if (ini)
        value = iniparser_getstring(ini, name, value);
    len = snprintf(buf, size, "%s", value);
    if (len >= size)
        len = size - 1;
    if (ini)
        iniparser_freedict(ini);
    free(name);
    free(path);
    return len;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char *path = unix_path(file), *name = entry(section, key);
    dictionary *ini = access(path, F_OK) == 0 ? iniparser_load(path) : dictionary_new(0);
    FILE *out = NULL;
    int ok = ini && iniparser_set(ini, section, NULL) == 0 && iniparser_set(ini, name, value) == 0
        && (out = fopen(path, "w")) != NULL;
    if (ok) {
        iniparser_dump_ini(ini, out);
        ok = fclose(out) == 0;
    }
    if (ini)
        iniparser_freedict(ini);
    free(name);
    free(path);
    return ok;
}
