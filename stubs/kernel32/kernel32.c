/* Stand-in for Windows' INI functions in kernel32 (GetPrivateProfileStringA and
 * WritePrivateProfileStringA), built into libkernel32.so where Mono looks for "kernel32".
 * Section and key names match without regard to case; backslashes in the path are folder
 * separators. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct { char **line; size_t count, cap; } lines_t;

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    return p;
}

/* The file's lines without their line ends; no file gives no lines. */
static void read_lines(const char *path, lines_t *l)
{
    char *p = unix_path(path), buf[4096];
    FILE *f = fopen(p, "r");
    l->line = NULL; l->count = l->cap = 0;
    free(p);
    if (!f) return;
    while (fgets(buf, sizeof buf, f)) {
        size_t n = strcspn(buf, "\r\n");
        buf[n] = 0;
        if (l->count == l->cap) {
            l->cap = l->cap ? l->cap * 2 : 16;
            l->line = realloc(l->line, l->cap * sizeof *l->line);
        }
        l->line[l->count++] = strdup(buf);
    }
    fclose(f);
}

static void free_lines(lines_t *l)
{
    size_t i;
    for (i = 0; i < l->count; i++) free(l->line[i]);
    free(l->line);
}

/* Copies s without leading and trailing blanks into out (size n). */
static size_t trimmed(const char *s, size_t len, char *out, size_t n)
{
    while (len && isspace((unsigned char)*s)) { s++; len--; }
    while (len && isspace((unsigned char)s[len - 1])) len--;
    if (len >= n) len = n - 1;
    memcpy(out, s, len);
    out[len] = 0;
    return len;
}

/* A "[name]" line naming the section, without regard to case. */
static int is_section(const char *line, const char *section)
{
    char name[1024];
    const char *end;
    while (isspace((unsigned char)*line)) line++;
    if (*line != '[' || !(end = strchr(line, ']'))) return 0;
    if (!section) return 1;
    trimmed(line + 1, end - line - 1, name, sizeof name);
    return strcasecmp(name, section) == 0;
}

/* The "key=value" line of the key; *value points after "=". */
static int is_key(const char *line, const char *key, const char **value)
{
    char name[1024];
    const char *eq = strchr(line, '=');
    if (!eq) return 0;
    trimmed(line, eq - line, name, sizeof name);
    *value = eq + 1;
    return strcasecmp(name, key) == 0;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buffer, int size, const char *path)
{
    int n = size, in = 0;
    size_t i, len = 0;
    const char *value = NULL;
    lines_t l;
    if (!buffer || n <= 0) return 0;
    read_lines(path ? path : "", &l);
    for (i = 0; i < l.count && section && key; i++) {
        if (is_section(l.line[i], NULL)) { in = is_section(l.line[i], section); continue; }
        if (in && is_key(l.line[i], key, &value)) {
            len = trimmed(value, strlen(value), buffer, n);
            break;
        }
        value = NULL;
    }
    if (!value) len = trimmed(def ? def : "", def ? strlen(def) : 0, buffer, n);
    free_lines(&l);
    return (int)len;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *path)
{
    lines_t l;
    size_t i, start = 0, end = 0, last = 0;
    int found = 0, done = 0;
    const char *v;
    char *p;
    FILE *f;
    if (!section || !path) return 0;
    read_lines(path, &l);
    /* The section runs from its header to the next header; last is its last non-blank line. */
    for (i = 0; i < l.count; i++) {
        if (is_section(l.line[i], NULL)) {
            if (found) break;
            if (is_section(l.line[i], section)) { found = 1; start = last = i; }
        } else if (found && l.line[i][0]) {
            last = i;
        }
    }
    end = found ? i : l.count;
    p = unix_path(path);
    f = fopen(p, "w");
    free(p);
    if (!f) { free_lines(&l); return 0; }
    for (i = 0; i < l.count; i++) {
        int in = found && i >= start && i < end;
        if (in && !key) continue; /* a null key deletes the section */
        if (in && i > start && is_key(l.line[i], key, &v)) {
            if (value && !done) fprintf(f, "%s=%s\r\n", key, value);
            done = 1; /* a null value deletes the key */
            continue;
        }
        fprintf(f, "%s\r\n", l.line[i]);
        if (in && i == last && key && value && !done) {
            fprintf(f, "%s=%s\r\n", key, value);
            done = 1;
        }
    }
    if (!found && key && value) fprintf(f, "[%s]\r\n%s=%s\r\n", section, key, value);
    fclose(f);
    free_lines(&l);
    return 1;
}
