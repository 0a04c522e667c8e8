/*
 * Stand-in for KERNEL32.DLL's profile functions (a Windows DLL, not to be had here): just
 * GetPrivateProfileString (also reached as GetPrivateProfileStringA) and GetPrivateProfileInt,
 * which IniFileClass declares and the code calls. Mono reaches it through the dllmap in
 * TALSALINSale.dll.config. Strings come as UTF-8; backslashes in paths become slashes.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = '\0';
    return s;
}

/* Copies the value of key into out, or, with key NULL, the section's key names, each ended by
 * a NUL, with one more NUL at the end; all cut to size. Returns the length without the last
 * NUL, or -1 when the file, the section or the key is absent. */
static long read_profile(const char *section, const char *key, const char *file,
                         char *out, unsigned long size)
{
    char path[4096], line[4096], *p, *eq, *value;
    unsigned long n = 0, len;
    int in_section = 0, found = 0;
    FILE *f;

    if (section == NULL || file == NULL) return -1;
    snprintf(path, sizeof path, "%s", file);
    for (p = path; *p; p++) if (*p == '\\') *p = '/';
    if ((f = fopen(path, "r")) == NULL) return -1;

    while (fgets(line, sizeof line, f) != NULL) {
        p = trim(line);
        if (*p == '[') {
            eq = strchr(p, ']');
            if (eq) *eq = '\0';
            in_section = strcasecmp(trim(p + 1), section) == 0;
            found |= in_section;
            continue;
        }
        if (!in_section || *p == ';' || (eq = strchr(p, '=')) == NULL) continue;
        *eq = '\0';
        p = trim(p);
        value = trim(eq + 1);
        if (key == NULL) {
            /* key names, as long as the name and the closing NUL still fit */
            len = strlen(p);
            if (n + len + 2 > size) break;
            memcpy(out + n, p, len + 1);
            n += len + 1;
            continue;
        }
        if (strcasecmp(p, key) != 0) continue;
        len = strlen(value);
        if (len >= 2 && (value[0] == '"' || value[0] == '\'') && value[len - 1] == value[0]) {
            value[len - 1] = '\0';
            value++;
        }
        fclose(f);
        snprintf(out, size, "%s", value);
        return (long)strlen(out);
    }
    fclose(f);
    if (key != NULL || !found) return -1;
    out[n] = '\0';
    if (n == 0 && size > 1) out[1] = '\0';
    return (long)n;
}

unsigned int GetPrivateProfileString(const char *section, const char *key, const char *def,
                                     char *out, unsigned int size, const char *file)
{
    long n;
    if (out == NULL || size == 0) return 0;
    n = read_profile(section, key, file, out, size);
    if (n >= 0) return (unsigned int)n;
    snprintf(out, size, "%s", def ? def : "");
    return (unsigned int)strlen(out);
}

unsigned int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                                      char *out, unsigned int size, const char *file)
{
    return GetPrivateProfileString(section, key, def, out, size, file);
}

unsigned int GetPrivateProfileInt(const char *section, const char *key, int def,
                                  const char *file)
{
    char buf[64];
    if (read_profile(section, key, file, buf, sizeof buf) < 0) return (unsigned int)def;
    return (unsigned int)strtol(buf, NULL, 10);
}
