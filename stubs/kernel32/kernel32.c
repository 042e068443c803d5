/* Stand-in for the two kernel32 calls proExamCheck declares (GetPrivateProfileStringA and
 * WritePrivateProfileStringA), which Mono cannot find on Linux. Built as libkernel32.so beside
 * proExamCheck.exe. Windows semantics: section and key names match without regard to case,
 * backslashes in the path are folder separators, the value is trimmed, the default is returned
 * when the key is absent, and writing creates the file, the section or the key as needed. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *p) {
    char *s = strdup(p);
    for (char *c = s; *c; c++) if (*c == '\\') *c = '/';
    return s;
}

static char *trim(char *s) {
    while (isspace((unsigned char)*s)) s++;
    char *e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Reads the whole file; returns NULL when it does not exist. */
static char *read_all(const char *path) {
    FILE *f = fopen(path, "rb");
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    fseek(f, 0, SEEK_SET);
    char *buf = malloc(n + 1);
    buf[fread(buf, 1, n, f)] = 0;
    fclose(f);
    return buf;
}

/* Is this line "[section]" for the given name? */
static int is_section(char *line, const char *name) {
    char *t = trim(line);
    size_t n = strlen(t);
    if (n < 2 || t[0] != '[' || t[n - 1] != ']') return 0;
    t[n - 1] = 0;
    int same = name && strcasecmp(trim(t + 1), name) == 0;
    return same ? 1 : 2;
}

/* Does this line set the key? Returns the value's start, or NULL. */
static char *key_value(char *line, const char *key) {
    char *eq = strchr(line, '=');
    if (!eq) return NULL;
    *eq = 0;
    int same = strcasecmp(trim(line), key) == 0;
    *eq = '=';
    return same ? eq + 1 : NULL;
}

unsigned int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                                      char *ret, unsigned int size, const char *file) {
    if (!ret || size == 0) return 0;
    const char *found = def ? def : "";
    char *path = unix_path(file), *text = read_all(path), *value = NULL;
    if (text && app && key) {
        int in = 0;
        for (char *line = strtok(text, "\r\n"); line; line = strtok(NULL, "\r\n")) {
            char copy[4096];
            snprintf(copy, sizeof copy, "%s", line);
            int s = is_section(copy, app);
            if (s) { in = (s == 1); continue; }
            char *v;
            if (in && (v = key_value(line, key))) { value = trim(v); break; }
        }
    }
    if (value) {
        size_t n = strlen(value);
        if (n >= 2 && (value[0] == '"' || value[0] == '\'') && value[n - 1] == value[0]) {
            value[n - 1] = 0;
            value++;
        }
        found = value;
    }
    unsigned int n = (unsigned int)strlen(found);
    if (n > size - 1) n = size - 1;
    memcpy(ret, found, n);
    ret[n] = 0;
    free(text);
    free(path);
    return n;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file) {
    if (!app || !key || !file) return 0;
    char *path = unix_path(file), *text = read_all(path);
    if (!text) text = strdup("");
    /* Every line is written back with CRLF, so an LF-only file can grow to twice its size. */
    size_t cap = 2 * strlen(text) + strlen(app) + strlen(key) + (value ? strlen(value) : 0) + 16;
    char *out = malloc(cap);
    out[0] = 0;
    int in = 0, done = 0;
    char *p = text;
    while (*p) {
        char *end = strpbrk(p, "\r\n");
        size_t len = end ? (size_t)(end - p) : strlen(p);
        char line[4096];
        snprintf(line, sizeof line, "%.*s", (int)len, p);
        p += len;
        while (*p == '\r' || *p == '\n') { if (*p++ == '\n') break; }
        char copy[4096];
        snprintf(copy, sizeof copy, "%s", line);
        int s = is_section(copy, app);
        if (s) {
            /* Leaving the section without having met the key: add it at the section's end. */
            if (in && !done && value) { strcat(out, key); strcat(out, "="); strcat(out, value); strcat(out, "\r\n"); done = 1; }
            in = (s == 1);
        } else if (in && !done && key_value(line, key)) {
            if (value) { strcat(out, key); strcat(out, "="); strcat(out, value); strcat(out, "\r\n"); }
            done = 1;
            continue;
        }
        strcat(out, line);
        strcat(out, "\r\n");
    }
    if (!done && value) {
        if (!in) { strcat(out, "["); strcat(out, app); strcat(out, "]\r\n"); }
        strcat(out, key); strcat(out, "="); strcat(out, value); strcat(out, "\r\n");
    }
    FILE *f = fopen(path, "wb");
    int ok = f && fwrite(out, 1, strlen(out), f) == strlen(out);
    if (f) fclose(f);
    free(out);
    free(text);
    free(path);
    return ok;
}
