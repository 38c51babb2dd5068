/*
 * Stand-in for the few Windows kernel32.dll functions that the suite calls through P/Invoke:
 * GetShortPathName (NFil, parts 002 and 004) and GetPrivateProfileString /
 * WritePrivateProfileString (NIni in BaseSetting). Built by BaseSetting's project as
 * libkernel32.so beside every program, where Mono finds it for DllImport "kernel32.dll".
 * Mono hands strings over as UTF-8 (CharSet Ansi and Auto alike); INI files are read and written
 * as text in cp932 (Shift_JIS), the ANSI code page of Japanese Windows, lines ending in CRLF.
 */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <stdarg.h>
#include <iconv.h>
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

/* s converted between code pages (iconv names) into a new string; a character that the other
   code page lacks becomes '?', as on Windows. */
static char *convert(const char *s, const char *to, const char *from)
{
    size_t inlen = strlen(s), outlen = 3 * inlen;
    char *in = (char *)s, *out = malloc(outlen + 1), *o = out;
    int utf8 = strcmp(from, "UTF-8") == 0;
    iconv_t cd = iconv_open(to, from);
    while (iconv(cd, &in, &inlen, &o, &outlen) == (size_t)-1 && inlen > 0) {
        /* one '?' for the character: its byte, and its UTF-8 continuation bytes, are skipped */
        *o++ = '?'; outlen--;
        do { in++; inlen--; } while (inlen > 0 && utf8 && (*in & 0xC0) == 0x80);
    }
    iconv_close(cd);
    *o = '\0';
    return out;
}

/* Writes a formatted line to the file in cp932. */
static void put(FILE *f, const char *format, ...)
{
    char *line, *text;
    va_list ap;
    va_start(ap, format);
    if (vasprintf(&line, format, ap) >= 0) {
        text = convert(line, "CP932", "UTF-8");
        fputs(text, f);
        free(text);
        free(line);
    }
    va_end(ap);
}

/* The whole file as an array of lines (without line ends, in UTF-8); returns the count, -1 if unreadable. */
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
        (*lines)[n++] = convert(buf, "UTF-8", "CP932");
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
            if (in && !done && lpKeyName != NULL && lpString != NULL) put(f, "%s=%s\r\n", lpKeyName, lpString);
            if (in) done = 1;
            in = strcasecmp(name, lpAppName) == 0;
            seen |= in;
            if (in && lpKeyName == NULL) continue;
        } else if (in && lpKeyName == NULL) {
            continue;
        } else if (in && is_key(lines[i], lpKeyName, &v)) {
            if (lpString != NULL && !done) put(f, "%s=%s\r\n", lpKeyName, lpString);
            done = 1;
            continue;
        }
        put(f, "%s\r\n", lines[i]);
    }
    if (lpKeyName != NULL && lpString != NULL && !done) {
        if (!seen) put(f, "[%s]\r\n", lpAppName);
        put(f, "%s=%s\r\n", lpKeyName, lpString);
    }
    free_lines(lines, n);
    return fclose(f) == 0;
}
