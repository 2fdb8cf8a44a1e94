/* Stand-in for the INI-file calls of Windows' kernel32.dll (the one C file of the project).
   Built into libkernel32.so beside TORREVAN.exe so that Mono finds the calls that the code
   declares from "kernel32": GetPrivateProfileString and WritePrivateProfileStringW, whose
   strings Mono passes as UTF-8 (Declare Auto and Declare Unicode alike). Windows behaviour: sections and keys
   are matched without regard to case, values are trimmed, the default is given when absent,
   the copy is cut to the buffer, and writing creates the file, section or key. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *p) {
    char *s = strdup(p ? p : ""), *c;
    for (c = s; *c; c++) if (*c == '\\') *c = '/';
    return s;
}

static char *trim(char *s) {
    char *e;
    while (*s && isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

static char *read_file(const char *path) {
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

/* Finds the value of key in section; copies it (trimmed) into out. Returns 1 when found. */
static int lookup(const char *text, const char *section, const char *key, char *out, size_t outsz) {
    char *copy = strdup(text), *line, *save = NULL;
    int in = 0, found = 0;
    for (line = strtok_r(copy, "\r\n", &save); line; line = strtok_r(NULL, "\r\n", &save)) {
        char *l = trim(line), *eq;
        if (*l == '[') {
            char *end = strchr(l, ']');
            if (end) *end = 0;
            in = strcasecmp(trim(l + 1), section) == 0;
        } else if (in && (eq = strchr(l, '=')) != NULL) {
            *eq = 0;
            if (strcasecmp(trim(l), key) == 0) {
                snprintf(out, outsz, "%s", trim(eq + 1));
                found = 1;
                break;
            }
        }
    }
    free(copy);
    return found;
}

int GetPrivateProfileString(const char *app, const char *key, const char *def, char *ret, int size, const char *file) {
    char *path = unix_path(file), *text = read_file(path), *val = malloc(65536), *t;
    int n;
    if (size <= 0) { free(path); free(text); free(val); return 0; }
    if (!(text && app && key && lookup(text, app, key, val, 65536)))
        snprintf(val, 65536, "%s", def ? def : "");
    t = trim(val);
    n = (int)strlen(t);
    if (n > size - 1) n = size - 1;
    memcpy(ret, t, n);
    ret[n] = 0;
    free(path); free(text); free(val);
    return n;
}

int WritePrivateProfileStringW(const char *app, const char *key, const char *val, const char *file) {
    char *path = unix_path(file), *text = read_file(path), *copy, *line, *save = NULL;
    FILE *f;
    int in = 0, done = 0, seen = 0;
    if (!app || !(f = fopen(path, "wb"))) { free(path); free(text); return 0; }
    copy = text ? text : strdup("");
    for (line = strtok_r(copy, "\r\n", &save); line; line = strtok_r(NULL, "\r\n", &save)) {
        char *l = trim(line), *eq;
        if (*l == '[') {
            char name[512];
            char *end = strchr(l, ']');
            if (in && !done && key && val) { fprintf(f, "%s=%s\r\n", key, val); done = 1; }
            snprintf(name, sizeof name, "%.*s", end ? (int)(end - l - 1) : (int)strlen(l + 1), l + 1);
            in = strcasecmp(trim(name), app) == 0;
            if (in) seen = 1;
            if (in && !key) continue;
        } else if (in) {
            if (!key) continue;
            if ((eq = strchr(l, '=')) != NULL) {
                char k[512];
                snprintf(k, sizeof k, "%.*s", (int)(eq - l), l);
                if (strcasecmp(trim(k), key) == 0) {
                    if (val && !done) fprintf(f, "%s=%s\r\n", key, val);
                    done = 1;
                    continue;
                }
            }
        }
        fprintf(f, "%s\r\n", l);
    }
    if (key && val && !done) {
        if (!seen || !in) fprintf(f, "[%s]\r\n", app);
        fprintf(f, "%s=%s\r\n", key, val);
    }
    fclose(f);
    free(copy); free(path);
    return 1;
}
