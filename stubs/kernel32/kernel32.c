/* Stands for kernel32.dll's INI functions GetPrivateProfileStringW and WritePrivateProfileStringW,
   which the IniModules declare. Mono loads this as libkernel32.so from beside the program and passes
   the Declare strings as UTF-8 char* (copying the buffer back). Sections and keys match without case,
   a missing key gives the default, a NULL value deletes the key, and a missing file is created. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

/* Windows path to a Unix one: no drive letter, slashes for backslashes. */
static char *unix_path(const char *p)
{
    if (isalpha((unsigned char)p[0]) && p[1] == ':') p += 2;
    char *s = strdup(p);
    for (char *c = s; *c; c++) if (*c == '\\') *c = '/';
    return s;
}

static char *read_all(const char *file)
{
    char *path = unix_path(file);
    FILE *f = fopen(path, "rb");
    free(path);
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    fseek(f, 0, SEEK_SET);
    char *s = malloc(n + 1);
    s[fread(s, 1, n, f)] = 0;
    fclose(f);
    return s;
}

/* Copies s[0..n) trimmed into out, returns out. */
static char *trim(const char *s, size_t n, char *out)
{
    while (n && isspace((unsigned char)*s)) { s++; n--; }
    while (n && isspace((unsigned char)s[n - 1])) n--;
    memmove(out, s, n);
    out[n] = 0;
    return out;
}

/* Finds section/key in text. Returns the key's line (start, end) or, when the key is missing,
   start = end = where a new key line goes (NULL when the section is missing). */
static void find(const char *text, const char *app, const char *key, const char **start, const char **end)
{
    char buf[4096];
    int in = 0;
    const char *line = text, *after = NULL;
    *start = *end = NULL;
    while (*line) {
        const char *eol = strchr(line, '\n');
        const char *next = eol ? eol + 1 : line + strlen(line);
        size_t len = (eol ? eol : next) - line;
        if (len >= sizeof buf) len = sizeof buf - 1;
        trim(line, len, buf);
        if (buf[0] == '[') {
            if (in) break;
            char *close = strchr(buf, ']');
            if (close) *close = 0;
            in = strcasecmp(trim(buf + 1, strlen(buf + 1), buf), app) == 0;
            if (in) after = next;
        } else if (in) {
            char *eq = strchr(buf, '=');
            if (eq && strcasecmp(trim(buf, eq - buf, buf), key) == 0) { *start = line; *end = next; return; }
            if (buf[0]) after = next;
        }
        line = next;
    }
    *start = *end = after;
}

unsigned int GetPrivateProfileStringW(const char *app, const char *key, const char *def,
                                      char *ret, unsigned int size, const char *file)
{
    char value[4096];
    const char *src = def ? def : "";
    char *text = (app && key && file) ? read_all(file) : NULL;
    if (text) {
        const char *start, *end;
        find(text, app, key, &start, &end);
        if (start != end) {
            const char *eq = strchr(start, '=');
            size_t n = end - eq - 1;
            if (n >= sizeof value) n = sizeof value - 1;
            src = trim(eq + 1, n, value);
        }
    }
    /* Copy what fits without cutting a UTF-8 sequence; count characters as UTF-16 units. */
    size_t n = 0;
    unsigned int count = 0;
    if (size == 0) { free(text); return 0; }
    while (src[n]) {
        unsigned char c = src[n];
        size_t w = c < 0x80 ? 1 : c >= 0xF0 ? 4 : c >= 0xE0 ? 3 : c >= 0xC0 ? 2 : 1;
        if (n + w > size - 1) break;
        n += w;
        count += w == 4 ? 2 : 1;
    }
    memcpy(ret, src, n);
    ret[n] = 0;
    free(text);
    return count;
}

int WritePrivateProfileStringW(const char *app, const char *key, const char *val, const char *file)
{
    if (!app || !key || !file) return 0;
    char *text = read_all(file);
    if (!text) {
        if (!val) return 1;
        text = strdup("");
    }
    const char *start, *end;
    find(text, app, key, &start, &end);
    if (!start && !val) { free(text); return 1; }
    char *path = unix_path(file);
    FILE *f = fopen(path, "wb");
    free(path);
    if (!f) { free(text); return 0; }
    if (!start) {
        /* New section at the end. */
        fputs(text, f);
        if (*text && text[strlen(text) - 1] != '\n') fputs("\r\n", f);
        fprintf(f, "[%s]\r\n%s=%s\r\n", app, key, val);
    } else {
        fwrite(text, 1, start - text, f);
        if (val) {
            if (start > text && start[-1] != '\n') fputs("\r\n", f);
            fprintf(f, "%s=%s\r\n", key, val);
        }
        fputs(end, f);
    }
    fclose(f);
    free(text);
    return 1;
}
