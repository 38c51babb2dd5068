/*
 * Stand-in for the few Windows kernel32.dll functions that the suite calls through P/Invoke:
 * GetShortPathName (NFil, parts 002 and 004) and GetPrivateProfileString /
 * WritePrivateProfileString (NIni in BaseSetting). Built by BaseSetting's project as
 * libkernel32.so beside every program, where Mono finds it for DllImport "kernel32.dll".
 * Strings arrive as UTF-8; INI files are read and written as text, lines ending in CRLF.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <sys/stat.h>

/* Linux has no 8.3 names: an existing path is its own short form; 0 when it does not exist. */
int GetShortPathName(const char *lpszLongPath, char *lpszShortPath, int cchBuffer)
{
    struct stat st;
    int len;
    if (lpszLongPath == NULL || stat(lpszLongPath, &st) != 0) return 0;
    len = (int)strlen(lpszLongPath);
    if (len + 1 > cchBuffer) return len + 1;
    memcpy(lpszShortPath, lpszLongPath, len + 1);
    return len;
}

/* The whole file as an array of lines (without line ends); returns the count, -1 if unreadable. */
static int read_lines(const char *file, char ***lines)
{
    FILE *f = fopen(file, "rb");
    char buf[8192];
    int n = 0, cap = 16;
    *lines = malloc(cap * sizeof(char *));
    if (f == NULL) return -1;
    while (fgets(buf, sizeof buf, f) != NULL) {
        buf[strcspn(buf, "\r\n")] = '\0';
        if (n == cap) *lines = realloc(*lines, (cap *= 2) * sizeof(char *));
        (*lines)[n++] = strdup(buf);
    }
    fclose(f);
    return n;
}

static void free_lines(char **lines, int n)
{
    while (n > 0) free(lines[--n]);
    free(lines);
}

/* Copies s without its surrounding blanks into out (size outsz). */
static void trim_copy(const char *s, size_t len, char *out, size_t outsz)
{
    while (len > 0 && isspace((unsigned char)*s)) { s++; len--; }
    while (len > 0 && isspace((unsigned char)s[len - 1])) len--;
    if (len >= outsz) len = outsz - 1;
    memcpy(out, s, len);
    out[len] = '\0';
}

/* The section name when the line is a header "[name]", else NULL. */
static int is_section(const char *line, char *name, size_t namesz)
{
    const char *s = line, *e;
    while (isspace((unsigned char)*s)) s++;
    if (*s != '[' || (e = strchr(s, ']')) == NULL) return 0;
    trim_copy(s + 1, e - s - 1, name, namesz);
    return 1;
}

/* True when the line is "key=..." for this key (names compared without case); *value after '='. */
static int is_key(const char *line, const char *key, const char **value)
{
    char name[1024];
    const char *eq = strchr(line, '=');
    if (eq == NULL) return 0;
    trim_copy(line, eq - line, name, sizeof name);
    *value = eq + 1;
    return strcasecmp(name, key) == 0;
}

unsigned int GetPrivateProfileString(const char *lpAppName, const char *lpKeyName, const char *lpDefault,
                                     char *lpReturnedString, unsigned int nSize, const char *lpFileName)
{
    char **lines, name[1024], value[8192];
    const char *found = NULL, *v;
    int n, i, in = 0;
    size_t len;
    if (nSize == 0) return 0;
    n = read_lines(lpFileName, &lines);
    for (i = 0; i < n && found == NULL; i++) {
        if (is_section(lines[i], name, sizeof name)) in = strcasecmp(name, lpAppName) == 0;
        else if (in && is_key(lines[i], lpKeyName, &v)) {
            trim_copy(v, strlen(v), value, sizeof value);
            len = strlen(value);
            if (len >= 2 && (value[0] == '"' || value[0] == '\'') && value[len - 1] == value[0]) {
                memmove(value, value + 1, len - 2);
                value[len - 2] = '\0';
            }
            found = value;
        }
    }
    if (found == NULL) found = lpDefault != NULL ? lpDefault : "";
    len = strlen(found);
    if (len > nSize - 1) len = nSize - 1;
    memcpy(lpReturnedString, found, len);
    lpReturnedString[len] = '\0';
    if (n >= 0) free_lines(lines, n); else free(lines);
    return (unsigned int)len;
}

/* Sets key=value in [section]; a NULL value removes the key, a NULL key the whole section. */
int WritePrivateProfileString(const char *lpAppName, const char *lpKeyName, const char *lpString,
                              const char *lpFileName)
{
    char **lines, name[1024];
    const char *v;
    int n, i, in = 0, seen = 0, done = 0;
    FILE *f;
    if (lpAppName == NULL || lpFileName == NULL) return 0;
    n = read_lines(lpFileName, &lines);
    if (n < 0) n = 0;
    f = fopen(lpFileName, "wb");
    if (f == NULL) { free_lines(lines, n); return 0; }
    for (i = 0; i < n; i++) {
        if (is_section(lines[i], name, sizeof name)) {
            /* a new key goes at the end of its section */
            if (in && !done && lpKeyName != NULL && lpString != NULL) fprintf(f, "%s=%s\r\n", lpKeyName, lpString);
            if (in) done = 1;
            in = strcasecmp(name, lpAppName) == 0;
            seen |= in;
            if (in && lpKeyName == NULL) continue;
        } else if (in && lpKeyName == NULL) {
            continue;
        } else if (in && is_key(lines[i], lpKeyName, &v)) {
            if (lpString != NULL && !done) fprintf(f, "%s=%s\r\n", lpKeyName, lpString);
            done = 1;
            continue;
        }
        fprintf(f, "%s\r\n", lines[i]);
    }
    if (lpKeyName != NULL && lpString != NULL && !done) {
        if (!seen) fprintf(f, "[%s]\r\n", lpAppName);
        fprintf(f, "%s=%s\r\n", lpKeyName, lpString);
    }
    free_lines(lines, n);
    return fclose(f) == 0;
}
