/* Stand-in for the Windows kernel32 profile functions (GetPrivateProfileStringA,
 * GetPrivateProfileSectionA, WritePrivateProfileStringA, WritePrivateProfileSectionA) that the
 * suite's programs declare with `Declare ... Lib "kernel32"`. Works on real INI files; Mono maps
 * "kernel32" to this library through the <dllmap> in each program's .exe.config.
 * Paths may use '\'; names of sections and keys match regardless of letter case. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

typedef struct { char **l; int n; const char *eol; } Ini;

static char *fixpath(const char *p) {
    char *s = strdup(p ? p : ""), *c;
    for (c = s; *c; c++) if (*c == '\\') *c = '/';
    return s;
}

static void load(Ini *ini, const char *path) {
    FILE *f = fopen(path, "rb");
    char buf[8192];
    ini->l = NULL; ini->n = 0; ini->eol = "\r\n";
    if (!f) return;
    int seen = 0;
    while (fgets(buf, sizeof buf, f)) {
        size_t k = strlen(buf);
        if (!seen && k && buf[k - 1] == '\n') { ini->eol = (k > 1 && buf[k - 2] == '\r') ? "\r\n" : "\n"; seen = 1; }
        while (k && (buf[k - 1] == '\n' || buf[k - 1] == '\r')) buf[--k] = 0;
        ini->l = realloc(ini->l, sizeof(char *) * (ini->n + 1));
        ini->l[ini->n++] = strdup(buf);
    }
    fclose(f);
}

static int save(Ini *ini, const char *path) {
    FILE *f = fopen(path, "wb");
    if (!f) return 0;
    for (int i = 0; i < ini->n; i++) if (ini->l[i]) fprintf(f, "%s%s", ini->l[i], ini->eol);
    fclose(f);
    return 1;
}

static void freeini(Ini *ini) {
    for (int i = 0; i < ini->n; i++) free(ini->l[i]);
    free(ini->l);
}

static const char *trim(const char *s, int *len) {
    while (*s == ' ' || *s == '\t') s++;
    int n = strlen(s);
    while (n && (s[n - 1] == ' ' || s[n - 1] == '\t')) n--;
    *len = n;
    return s;
}

/* Section name of a "[name]" line, or NULL. */
static int issection(const char *line, const char *name) {
    int n; const char *s = trim(line, &n);
    if (n < 2 || s[0] != '[') return 0;
    const char *e = memchr(s, ']', n);
    if (!e) return 0;
    if (!name) return 1;
    int k; const char *t = trim(s + 1, &k); (void)t;
    const char *b = s + 1; while (*b == ' ') b++;
    const char *q = e; while (q > b && q[-1] == ' ') q--;
    return (int)strlen(name) == q - b && strncasecmp(b, name, q - b) == 0;
}

/* Index of the section's header line, or -1. */
static int findsec(Ini *ini, const char *sec) {
    for (int i = 0; i < ini->n; i++) if (issection(ini->l[i], sec)) return i;
    return -1;
}

/* Key of a "key=value" line: copies it (trimmed) into out; returns pointer to value or NULL. */
static const char *splitkey(const char *line, char *out, size_t outsz) {
    const char *eq = strchr(line, '=');
    if (!eq || line[0] == ';') return NULL;
    int n; const char *k = trim(line, &n);
    n = eq - k; while (n && (k[n - 1] == ' ' || k[n - 1] == '\t')) n--;
    if (n < 0) n = 0;
    if ((size_t)n >= outsz) n = outsz - 1;
    memcpy(out, k, n); out[n] = 0;
    return eq + 1;
}

static int findkey(Ini *ini, int sec, const char *key) {
    char k[1024];
    for (int i = sec + 1; i < ini->n && !issection(ini->l[i], NULL); i++)
        if (splitkey(ini->l[i], k, sizeof k) && strcasecmp(k, key) == 0) return i;
    return -1;
}

/* Copies a list of strings ("a\0b\0\0") into buf of size; returns chars written before the final NUL. */
typedef struct { char *buf; unsigned size; unsigned used; int full; } Out;
static void put(Out *o, const char *s, int n) {
    if (o->full || o->size < 2) { o->full = 1; return; }
    if (o->used + n + 1 > o->size - 1) { n = o->size - 2 - o->used; o->full = 1; if (n < 0) n = 0; }
    memcpy(o->buf + o->used, s, n); o->used += n;
    o->buf[o->used++] = 0; o->buf[o->used] = 0;
}

long GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *buf, unsigned int size, const char *file) {
    char *path = fixpath(file); Ini ini; load(&ini, path); free(path);
    long r = 0;
    if (!buf || size == 0) { freeini(&ini); return 0; }
    if (!app || !key) {
        Out o = { buf, size, 0, 0 }; buf[0] = 0; if (size > 1) buf[1] = 0;
        if (!app) {
            for (int i = 0; i < ini.n; i++) if (issection(ini.l[i], NULL)) {
                int n; const char *s = trim(ini.l[i], &n); const char *e = strchr(s, ']');
                put(&o, s + 1, e - s - 1);
            }
        } else {
            int sec = findsec(&ini, app); char k[1024];
            for (int i = sec < 0 ? ini.n : sec + 1; i < ini.n && !issection(ini.l[i], NULL); i++)
                if (splitkey(ini.l[i], k, sizeof k)) put(&o, k, strlen(k));
        }
        freeini(&ini);
        return o.used ? (long)o.used - (o.full ? 0 : 0) : 0;
    }
    int sec = findsec(&ini, app), i = sec < 0 ? -1 : findkey(&ini, sec, key);
    const char *v; int n;
    char k[1024];
    if (i >= 0) { v = trim(splitkey(ini.l[i], k, sizeof k), &n);
        if (n >= 2 && (v[0] == '"' || v[0] == '\'') && v[n - 1] == v[0]) { v++; n -= 2; } }
    else { v = trim(def ? def : "", &n); }
    if ((unsigned)n > size - 1) n = size - 1;
    memcpy(buf, v, n); buf[n] = 0; r = n;
    freeini(&ini);
    return r;
}

long GetPrivateProfileSectionA(const char *app, char *buf, unsigned int size, const char *file) {
    char *path = fixpath(file); Ini ini; load(&ini, path); free(path);
    Out o = { buf, size, 0, 0 };
    if (!buf || size == 0) { freeini(&ini); return 0; }
    buf[0] = 0; if (size > 1) buf[1] = 0;
    int sec = findsec(&ini, app);
    for (int i = sec < 0 ? ini.n : sec + 1; i < ini.n && !issection(ini.l[i], NULL); i++) {
        int n; const char *s = trim(ini.l[i], &n);
        if (n && s[0] != ';') put(&o, s, n);
    }
    freeini(&ini);
    return o.used;
}

static void insertline(Ini *ini, int at, const char *s) {
    ini->l = realloc(ini->l, sizeof(char *) * (ini->n + 1));
    memmove(ini->l + at + 1, ini->l + at, sizeof(char *) * (ini->n - at));
    ini->l[at] = strdup(s); ini->n++;
}

static void removeline(Ini *ini, int at) {
    free(ini->l[at]);
    memmove(ini->l + at, ini->l + at + 1, sizeof(char *) * (ini->n - at - 1));
    ini->n--;
}

/* End of a section's body (index after its last non-blank line). */
static int secend(Ini *ini, int sec) {
    int i = sec + 1, last = sec + 1;
    for (; i < ini->n && !issection(ini->l[i], NULL); i++) { int n; trim(ini->l[i], &n); if (n) last = i + 1; }
    return last;
}

static int addsec(Ini *ini, const char *app) {
    char *h = malloc(strlen(app) + 3); sprintf(h, "[%s]", app);
    insertline(ini, ini->n, h); free(h);
    return ini->n - 1;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *str, const char *file) {
    if (!app) return 0;
    char *path = fixpath(file); Ini ini; load(&ini, path);
    int sec = findsec(&ini, app);
    if (!key) {                               /* delete the whole section */
        if (sec >= 0) { int e = sec + 1; while (e < ini.n && !issection(ini.l[e], NULL)) e++;
            while (e-- > sec) removeline(&ini, sec); }
    } else {
        int i = sec < 0 ? -1 : findkey(&ini, sec, key);
        if (!str) { if (i >= 0) removeline(&ini, i); }
        else {
            char *line = malloc(strlen(key) + strlen(str) + 2); sprintf(line, "%s=%s", key, str);
            if (i >= 0) { free(ini.l[i]); ini.l[i] = line; }
            else { if (sec < 0) sec = addsec(&ini, app); insertline(&ini, secend(&ini, sec), line); free(line); }
        }
    }
    int ok = save(&ini, path);
    freeini(&ini); free(path);
    return ok;
}

int WritePrivateProfileSectionA(const char *app, const char *str, const char *file) {
    if (!app) return 0;
    char *path = fixpath(file); Ini ini; load(&ini, path);
    int sec = findsec(&ini, app);
    if (sec < 0) sec = addsec(&ini, app);
    else while (sec + 1 < ini.n && !issection(ini.l[sec + 1], NULL)) removeline(&ini, sec + 1);
    int at = sec + 1;
    for (const char *s = str; s && *s; s += strlen(s) + 1) insertline(&ini, at++, s);
    int ok = save(&ini, path);
    freeini(&ini); free(path);
    return ok;
}
