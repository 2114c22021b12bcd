/*
 * Stand-in for the two profile functions of the Windows library kernel32 that IxteVex declares
 * (GetPrivateProfileStringA, WritePrivateProfileStringA); Mono loads it as libkernel32.so.
 * INI files as Windows reads and writes them: section and key found regardless of case, the
 * default when missing, the length copied as result, the file created on first write, a key
 * replaced in place, a NULL value deleting the key and a NULL key deleting the section.
 * Backslashes in the file name are taken as folder separators.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct { char **line; int count; } Lines;

static char *unix_path(const char *name) {
    char *p = strdup(name), *c;
    for (c = p; *c; c++) if (*c == '\\') *c = '/';
    return p;
}

static void trim(const char *s, const char **start, size_t *len) {
    const char *e = s + strlen(s);
    while (*s && isspace((unsigned char)*s)) s++;
    while (e > s && isspace((unsigned char)e[-1])) e--;
    *start = s; *len = (size_t)(e - s);
}

static Lines read_lines(const char *file) {
    Lines l = {NULL, 0};
    char *path = unix_path(file), buf[8192];
    FILE *f = fopen(path, "rb");
    free(path);
    if (!f) return l;
    while (fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = 0;
        l.line = realloc(l.line, sizeof(char *) * (l.count + 1));
        l.line[l.count++] = strdup(buf);
    }
    fclose(f);
    return l;
}

static void free_lines(Lines *l) {
    for (int i = 0; i < l->count; i++) free(l->line[i]);
    free(l->line);
}

/* the line of "[section]", or -1 */
static int find_section(Lines *l, const char *section) {
    for (int i = 0; i < l->count; i++) {
        const char *s; size_t n;
        trim(l->line[i], &s, &n);
        if (n >= 2 && s[0] == '[' && s[n - 1] == ']' && n - 2 == strlen(section) && strncasecmp(s + 1, section, n - 2) == 0)
            return i;
    }
    return -1;
}

/* the end of the section that starts at line sec (the next section's line or the count) */
static int section_end(Lines *l, int sec) {
    int i = sec + 1;
    while (i < l->count) {
        const char *s; size_t n;
        trim(l->line[i], &s, &n);
        if (n > 0 && s[0] == '[') break;
        i++;
    }
    return i;
}

/* the line of "key=" inside the section, or -1; *value points behind the '=' */
static int find_key(Lines *l, int sec, const char *key, const char **value) {
    int end = section_end(l, sec);
    for (int i = sec + 1; i < end; i++) {
        char *eq = strchr(l->line[i], '=');
        if (!eq) continue;
        const char *s = l->line[i];
        while (*s && isspace((unsigned char)*s)) s++;
        const char *e = eq;
        while (e > s && isspace((unsigned char)e[-1])) e--;
        if ((size_t)(e - s) == strlen(key) && strncasecmp(s, key, e - s) == 0) {
            *value = eq + 1;
            return i;
        }
    }
    return -1;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def, char *buf, int size, const char *file) {
    if (!buf || size <= 0) return 0;
    Lines l = read_lines(file);
    const char *value = NULL, *s;
    size_t n;
    int sec = section ? find_section(&l, section) : -1;
    if (sec >= 0 && key) find_key(&l, sec, key, &value);
    trim(value ? value : (def ? def : ""), &s, &n);
    if (n > (size_t)(size - 1)) n = (size_t)(size - 1);
    memcpy(buf, s, n);
    buf[n] = 0;
    free_lines(&l);
    return (int)n;
}

long WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file) {
    if (!section) return 0;
    Lines l = read_lines(file);
    int sec = find_section(&l, section), at = -1, remove_from = -1, remove_to = -1;
    char *entry = NULL;
    if (key && value) {
        entry = malloc(strlen(key) + strlen(value) + 2);
        sprintf(entry, "%s=%s", key, value);
    }
    if (sec >= 0 && !key) {                      /* delete the whole section */
        remove_from = sec; remove_to = section_end(&l, sec);
    } else if (sec >= 0) {
        const char *old;
        int k = find_key(&l, sec, key, &old);
        if (k >= 0 && entry) { free(l.line[k]); l.line[k] = entry; entry = NULL; }
        else if (k >= 0) { remove_from = k; remove_to = k + 1; }
        else if (entry) {                        /* behind the section's last entry */
            at = section_end(&l, sec);
            while (at > sec + 1 && l.line[at - 1][0] == 0) at--;
        }
    } else if (entry) {                          /* a new section at the end */
        l.line = realloc(l.line, sizeof(char *) * (l.count + 1));
        l.line[l.count++] = malloc(strlen(section) + 3);
        sprintf(l.line[l.count - 1], "[%s]", section);
        at = l.count;
    }
    if (at >= 0) {
        l.line = realloc(l.line, sizeof(char *) * (l.count + 1));
        memmove(l.line + at + 1, l.line + at, sizeof(char *) * (l.count - at));
        l.line[at] = entry; entry = NULL;
        l.count++;
    }
    if (remove_from >= 0) {
        for (int i = remove_from; i < remove_to; i++) free(l.line[i]);
        memmove(l.line + remove_from, l.line + remove_to, sizeof(char *) * (l.count - remove_to));
        l.count -= remove_to - remove_from;
    }
    free(entry);
    char *path = unix_path(file);
    FILE *f = fopen(path, "wb");
    free(path);
    if (f) {
        for (int i = 0; i < l.count; i++) fprintf(f, "%s\r\n", l.line[i]);
        fclose(f);
    }
    free_lines(&l);
    return f != NULL;
}
