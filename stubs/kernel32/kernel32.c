/* Stand-in for the two INI routines of Windows' kernel32 that Module1 declares
   (GetPrivateProfileStringA, WritePrivateProfileStringA), built as libkernel32.so beside the exe.
   Windows' INI format: [section] lines, key=value lines, ';' comments; names match without case. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

/* Mono hands each string argument of Module1's Declares over as UTF-8 and copies it back
   afterwards, decoding as many bytes as the string had characters. For an argument holding
   non-ASCII text that cuts a character in two and the call fails, so once an input argument has
   been used its first bytes are left as whole characters (the copy is not read again). */
static void keep_whole(char *s) {
    size_t units = 0, i, cut = 0;
    unsigned char *u = (unsigned char *)s;
    if (!s) return;
    for (i = 0; u[i]; i++)
        if ((u[i] & 0xC0) != 0x80) units += u[i] >= 0xF0 ? 2 : 1;
    for (i = 0; i < units && u[i]; i++)
        if ((u[i] & 0xC0) != 0x80) cut = i;
    if (units < strlen(s) && (u[cut] & 0x80)) for (i = cut; i < units; i++) s[i] = ' ';
}

static char *unix_path(const char *p) {
    char *s = strdup(p), *c;
    for (c = s; *c; c++) if (*c == '\\') *c = '/';
    return s;
}

static char *trim(char *s) {
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

static char *read_all(const char *path) {
    FILE *f = fopen(path, "rb");
    long n;
    char *buf;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END); n = ftell(f); fseek(f, 0, SEEK_SET);
    buf = malloc(n + 1);
    n = (long)fread(buf, 1, n, f);
    buf[n] = 0;
    fclose(f);
    return buf;
}

/* Finds key in section; returns a pointer to the value's line in text (or NULL) and sets the
   line spans the writer needs: where the section ends and where the key's line starts/ends. */
static char *find_key(char *text, const char *section, const char *key,
                      char **sec_end, char **line_start, char **line_end) {
    char *p = text;
    int in_sec = 0;
    *sec_end = NULL; *line_start = *line_end = NULL;
    while (*p) {
        char *nl = strchr(p, '\n'), *end = nl ? nl + 1 : p + strlen(p);
        char line[4096], *t;
        size_t len = (size_t)(end - p) < sizeof line - 1 ? (size_t)(end - p) : sizeof line - 1;
        memcpy(line, p, len); line[len] = 0;
        t = trim(line);
        if (*t == '[') {
            char *close = strchr(t, ']');
            if (in_sec) return NULL;
            if (close) { *close = 0; in_sec = strcasecmp(trim(t + 1), section) == 0; }
            if (in_sec) *sec_end = end;
        } else if (in_sec) {
            char *eq = strchr(t, '=');
            if (*t && *t != ';') *sec_end = end;
            if (eq && *t != ';') {
                *eq = 0;
                if (strcasecmp(trim(t), key) == 0) {
                    *line_start = p; *line_end = end;
                    return p + (eq + 1 - line);
                }
            }
        }
        p = end;
    }
    return NULL;
}

static int get_value(const char *section, const char *key, const char *def,
                     char *out, int size, const char *file) {
    char *path = unix_path(file), *text = read_all(path), *value = NULL, *se, *ls, *le;
    char buf[4096];
    int n;
    free(path);
    if (size <= 0) { free(text); return 0; }
    if (text && section && key && (value = find_key(text, section, key, &se, &ls, &le))) {
        size_t len = (size_t)(le - value) < sizeof buf - 1 ? (size_t)(le - value) : sizeof buf - 1;
        memcpy(buf, value, len); buf[len] = 0;
        value = trim(buf);
        n = (int)strlen(value);
        if (n >= 2 && (value[0] == '"' || value[0] == '\'') && value[n - 1] == value[0]) {
            value[n - 1] = 0; value++;
        }
    } else {
        strncpy(buf, def ? def : "", sizeof buf - 1); buf[sizeof buf - 1] = 0;
        value = buf;
        n = (int)strlen(value);
        while (n > 0 && value[n - 1] == ' ') value[--n] = 0;
    }
    n = (int)strlen(value);
    if (n > size - 1) n = size - 1;
    while (n > 0 && (value[n] & 0xC0) == 0x80) n--;
    memcpy(out, value, n);
    out[n] = 0;
    free(text);
    return n;
}

static int put_value(const char *section, const char *key, const char *value,
                     const char *file) {
    char *path = unix_path(file), *text = read_all(path), *se, *ls, *le;
    FILE *f;
    if (!section) { free(path); free(text); return 0; }
    if (!text) text = strdup("");
    f = fopen(path, "wb");
    free(path);
    if (!f) { free(text); return 0; }
    find_key(text, section, key ? key : "", &se, &ls, &le);
    if (ls) {                                  /* replace (or delete) the key's line */
        fwrite(text, 1, ls - text, f);
        if (value) fprintf(f, "%s=%s\r\n", key, value);
        fputs(le, f);
    } else if (se) {                           /* append the key at the end of its section */
        fwrite(text, 1, se - text, f);
        if (se > text && se[-1] != '\n') fputs("\r\n", f);
        if (key && value) fprintf(f, "%s=%s\r\n", key, value);
        fputs(se, f);
    } else {                                   /* new section at the end of the file */
        fputs(text, f);
        if (*text && text[strlen(text) - 1] != '\n') fputs("\r\n", f);
        fprintf(f, "[%s]\r\n", section);
        if (key && value) fprintf(f, "%s=%s\r\n", key, value);
    }
    fclose(f);
    free(text);
    return 1;
}

int GetPrivateProfileStringA(char *section, char *key, char *def, char *out, int size, char *file) {
    int n = get_value(section, key, def, out, size, file);
    keep_whole(section); keep_whole(key); keep_whole(def); keep_whole(file);
    return n;
}

int WritePrivateProfileStringA(char *section, char *key, char *value, char *file) {
    int r = put_value(section, key, value, file);
    keep_whole(section); keep_whole(key); keep_whole(value); keep_whole(file);
    return r;
}
