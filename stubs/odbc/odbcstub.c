/* Stands in for the Windows ODBC drivers "Microsoft Access Driver (*.mdb)", "Microsoft Access
 * Driver (*.mdb, *.accdb)" and "SQL Server": a unixODBC driver that hands every call on to Debian's
 * SQLite ODBC driver (libsqlite3odbc, linked below), except these, which it rewrites first:
 * - SQLDriverConnect: DBQ=<file.mdb> opens that file ('\' read as '/', letter case resolved against
 *   the file system) as a SQLite database; database=<Name> (SQL Server) opens <DbFolder>/<lower name>.db,
 *   DbFolder being set in odbcinst.ini; server/uid/pwd are ignored, so no address is called.
 * - SQLExecDirect/SQLPrepare: the Jet and T-SQL forms the suite's SQL uses become SQLite's; a batch of
 *   statements on lines of their own runs one by one; 'dd-MMM-yyyy' dates, in the text and in text
 *   parameters (noted by SQLBindParameter), become 'yyyy-mm-dd'.
 * - sqlite3_extension_init: loaded by the SQLite driver (LoadExt=) into each connection, adds the
 *   Jet/T-SQL functions that SQL calls and the sysobjects and MSysObjects views. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <time.h>
#include <sys/stat.h>
#include <sql.h>
#include <sqlext.h>
#include <odbcinst.h>
#include <sqlite3ext.h>
SQLITE_EXTENSION_INIT1

typedef struct { char *p; size_t n, cap; } Buf;
static void put(Buf *b, const char *s, size_t n) {
    if (b->n + n + 1 > b->cap) { b->cap = (b->n + n + 1) * 2; b->p = realloc(b->p, b->cap); }
    memcpy(b->p + b->n, s, n); b->n += n; b->p[b->n] = 0;
}
static void puts_(Buf *b, const char *s) { put(b, s, strlen(s)); }

static void *real(const char *name) { return dlsym(RTLD_NEXT, name); }

/* ---------- connection strings ---------- */

/* Value of key (case-insensitive) in "k=v;k={v};..." into out; 1 if found. */
static int attr(const char *cs, const char *key, char *out, size_t len) {
    size_t kl = strlen(key);
    const char *p = cs;
    while (*p) {
        while (*p == ';' || *p == ' ') p++;
        const char *eq = strchr(p, '=');
        if (!eq) break;
        const char *k = p, *ke = eq;
        while (ke > k && ke[-1] == ' ') ke--;
        const char *v = eq + 1, *ve;
        if (*v == '{') { v++; ve = strchr(v, '}'); if (!ve) ve = v + strlen(v); p = *ve ? ve + 1 : ve; }
        else { ve = strchr(v, ';'); if (!ve) ve = v + strlen(v); p = ve; }
        if ((size_t)(ke - k) == kl && strncasecmp(k, key, kl) == 0) {
            size_t n = ve - v < (long)len - 1 ? (size_t)(ve - v) : len - 1;
            memcpy(out, v, n); out[n] = 0;
            return 1;
        }
        while (*p && *p != ';') p++;
    }
    return 0;
}

/* Turns '\' into '/' and, where a part of the path does not exist in that letter case,
 * takes the entry of the folder that differs from it only in case. */
static void resolve(const char *in, char *out, size_t len) {
    char path[4096]; size_t n = 0;
    snprintf(path, sizeof path, "%s", in);
    for (char *c = path; *c; c++) if (*c == '\\') *c = '/';
    out[0] = 0;
    char *save, *part = strtok_r(path, "/", &save);
    if (in[0] == '/' || in[0] == '\\') { snprintf(out, len, "/"); n = 1; }
    for (; part; part = strtok_r(NULL, "/", &save)) {
        char cand[4096]; struct stat st;
        snprintf(cand, sizeof cand, "%s%s", out, part);
        if (stat(cand, &st) != 0) {
            DIR *d = opendir(n ? out : ".");
            struct dirent *e;
            while (d && (e = readdir(d)))
                if (strcasecmp(e->d_name, part) == 0) { snprintf(cand, sizeof cand, "%s%s", out, e->d_name); break; }
            if (d) closedir(d);
        }
        snprintf(out, len, "%s/", cand);
        n = strlen(out);
    }
    if (n > 1) out[n - 1] = 0;
}

static char *connstr(const char *cs) {
    char v[4096], file[4096], drv[256] = "", self[4096] = "";
    Dl_info di;
    if (dladdr((void *)connstr, &di) && di.dli_fname) snprintf(self, sizeof self, "%s", di.dli_fname);
    attr(cs, "Driver", drv, sizeof drv);
    if (attr(cs, "DBQ", v, sizeof v)) resolve(v, file, sizeof file);
    else if (attr(cs, "Database", v, sizeof v)) {
        char dir[4096] = "";
        SQLGetPrivateProfileString(drv, "DbFolder", "", dir, sizeof dir, "ODBCINST.INI");
        if (!dir[0]) { snprintf(dir, sizeof dir, "%s", self); char *s = strrchr(dir, '/'); if (s) strcpy(s, "/SqlServer"); }
        for (char *c = v; *c; c++) *c = tolower((unsigned char)*c);
        snprintf(file, sizeof file, "%s/%s.db", dir, v);
    } else file[0] = 0;
    Buf b = {0};
    puts_(&b, "Driver={"); puts_(&b, drv); puts_(&b, "};Database="); puts_(&b, file);
    puts_(&b, ";NoCreat=1;LoadExt="); puts_(&b, self); puts_(&b, ";");
    return b.p;
}

SQLRETURN SQL_API SQLDriverConnect(SQLHDBC dbc, SQLHWND w, SQLCHAR *in, SQLSMALLINT inlen, SQLCHAR *out,
                                   SQLSMALLINT outmax, SQLSMALLINT *outlen, SQLUSMALLINT compl) {
    static SQLRETURN (*f)(SQLHDBC, SQLHWND, SQLCHAR *, SQLSMALLINT, SQLCHAR *, SQLSMALLINT, SQLSMALLINT *, SQLUSMALLINT);
    if (!f) f = real("SQLDriverConnect");
    char *s = inlen == SQL_NTS ? strdup((char *)in) : strndup((char *)in, inlen);
    char *c = connstr(s);
    if (getenv("ODBCSTUB_TRACE")) fprintf(stderr, "odbcstub: %s\n", c);
    SQLRETURN r = f(dbc, w, (SQLCHAR *)c, SQL_NTS, out, outmax, outlen, compl);
    free(s); free(c);
    return r;
}

/* ---------- SQL ---------- */

static int wordeq(const char *s, size_t n, const char *w) { return strlen(w) == n && strncasecmp(s, w, n) == 0; }
static const char *skipws(const char *s) { while (isspace((unsigned char)*s)) s++; return s; }
static int isid(int c) { return isalnum(c) || c == '_'; }

/* Offset of keyword kw outside quotes and parentheses, or -1. */
static long findkw(const char *s, const char *kw) {
    int depth = 0; size_t kl = strlen(kw);
    for (const char *p = s; *p; p++) {
        if (*p == '\'' || *p == '"') { char q = *p; while (*++p && *p != q); if (!*p) break; }
        else if (*p == '(') depth++;
        else if (*p == ')') depth--;
        else if (!depth && strncasecmp(p, kw, kl) == 0 && (p == s || !isid(p[-1])) && !isid(p[kl])) return p - s;
    }
    return -1;
}

/* #m/d/yyyy[ h:mm[:ss][ AM|PM]]# (d/m/yyyy when m > 12, as Jet reads it) or #yyyy-mm-dd...# -> 'yyyy-mm-dd[ hh:mm:ss]' */
static int parsedate(const char *s, int *Y, int *M, int *D, int *h, int *m, int *sec);
static int datelit(const char *s, Buf *o) {
    const char *e = strchr(s + 1, '#');
    if (!e || e - s > 40) return 0;
    char in[48], out[40]; int Y, M, D, h, m, sec;
    memcpy(in, s + 1, e - s - 1); in[e - s - 1] = 0;
    if (!parsedate(in, &Y, &M, &D, &h, &m, &sec)) return 0;
    if (h || m || sec) snprintf(out, sizeof out, "'%04d-%02d-%02d %02d:%02d:%02d'", Y, M, D, h, m, sec);
    else snprintf(out, sizeof out, "'%04d-%02d-%02d'", Y, M, D);
    puts_(o, out);
    return (int)(e - s + 1);
}

/* 'dd-MMM-yyyy' (a date as VB's Format writes it and SQL Server reads it) -> 'yyyy-mm-dd', which the
 * SQLite driver reads back as a date and which sorts and compares as one */
static int mmmdate(const char *s, size_t n, Buf *o) {
    static const char mon[] = "janfebmaraprmayjunjulaugsepoctnovdec";
    int d, y, k = 0; char m[4], out[16];
    if (*s != '\'' || n < 12 || n > 13 || sscanf(s + 1, "%2d-%3[A-Za-z]-%4d'%n", &d, m, &y, &k) != 3 || k != (int)n - 1 || strlen(m) != 3 || y < 1000) return 0;
    for (char *c = m; *c; c++) *c = tolower((unsigned char)*c);
    const char *f = strstr(mon, m);
    if (!f || (f - mon) % 3 || d < 1 || d > 31) return 0;
    snprintf(out, sizeof out, "'%04d-%02d-%02d'", y, (int)(f - mon) / 3 + 1, d);
    puts_(o, out);
    return 1;
}

/* After a '+': more "+ column" and then = or <> and a quoted text: the columns are texts joined
 * (name7+name8+name9='x'), so '+' is '||'. */
static int joinedtext(const char *p) {
    for (;;) {
        p = skipws(p);
        if (!isid(*p)) return 0;
        while (isid(*p) || *p == '.') p++;
        p = skipws(p);
        if (*p != '+') break;
        p++;
    }
    if (*p == '=') p++; else if (p[0] == '<' && p[1] == '>') p += 2; else return 0;
    return *skipws(p) == '\'';
}

static int kw(const char *p, const char *w) { size_t n = strlen(w); return !strncasecmp(p, w, n) && !isid(p[n]); }

/* T-SQL UPDATE t SET ... FROM t [[AS] a] [INNER JOIN u [v] ON c] [WHERE w]: the t named again in FROM is the
 * row updated -> UPDATE t [AS a] SET ... [FROM u [v]] WHERE (c) AND (w). SET t.col = loses its "t.".
 * Takes s (freed when rewritten). */
static char *updfrom(char *s) {
    const char *t = skipws(s);
    if (!kw(t, "update")) return s;
    const char *tn = skipws(t + 6), *te = tn;
    while (isid(*te)) te++;
    long set = findkw(te, "set"), from = set < 0 ? -1 : findkw(te + set + 3, "from");
    if (from < 0) return s;
    const char *sv = te + set + 3, *se = sv + from, *fv = se + 4;
    long where = findkw(fv, "where");
    const char *fe = where < 0 ? fv + strlen(fv) : fv + where;
    const char *n1 = skipws(fv), *n1e = n1, *al = NULL, *ale = NULL, *jt = NULL, *jte = NULL, *on = NULL;
    while (isid(*n1e)) n1e++;
    int same = n1e - n1 == te - tn && !strncasecmp(n1, tn, te - tn);
    if (same) {
        const char *x = skipws(n1e);
        if (kw(x, "as")) x = skipws(x + 2);
        if (x < fe && isid(*x) && !kw(x, "inner") && !kw(x, "join")) { al = ale = x; while (isid(*ale)) ale++; x = skipws(ale); }
        if (kw(x, "inner")) x = skipws(x + 5);
        if (x < fe) {
            long o;
            if (!kw(x, "join") || (o = findkw(jt = skipws(x + 4), "on")) < 0 || jt + o > fe) return s;
            jte = jt + o; on = jte + 2;
        }
    }
    Buf b = {0};
    puts_(&b, "UPDATE "); put(&b, tn, te - tn);
    if (al) { puts_(&b, " AS "); put(&b, al, ale - al); }
    puts_(&b, " SET");
    for (const char *p = sv; p < se;) { /* each "col = value", the column without its table */
        const char *c = skipws(p), *q = c;
        while (isid(*q)) q++;
        if (q > c && *q == '.') { put(&b, p, c - p); p = q + 1; }
        for (int d = 0; p < se;) {
            char ch = *p;
            if (ch == '\'' || ch == '"') { const char *e = strchr(p + 1, ch); if (!e || e >= se) e = se - 1; put(&b, p, e - p + 1); p = e + 1; continue; }
            d += (ch == '(') - (ch == ')');
            put(&b, p++, 1);
            if (ch == ',' && !d) break;
        }
    }
    if (!same) { puts_(&b, "FROM"); put(&b, fv, fe - fv); }
    else if (jt) { puts_(&b, "FROM "); put(&b, jt, jte - jt); }
    if (on) {
        puts_(&b, " WHERE ("); put(&b, on, fe - on); puts_(&b, ")");
        if (where >= 0) { puts_(&b, " AND ("); puts_(&b, fe + 5); puts_(&b, ")"); }
    } else if (where >= 0) { puts_(&b, " "); puts_(&b, fe); }
    free(s);
    return b.p;
}

static char *translate(const char *s) {
    Buf o = {0};
    int depth = 0, limit[64] = {0};
    const char *st = skipws(s);
    int ddl = strncasecmp(st, "create", 6) == 0 || strncasecmp(st, "alter", 5) == 0;
    char prev[32] = "";
    puts_(&o, "");
    for (const char *p = s; *p;) {
        if (*p == '\'' || *p == '"') {
            const char *q = p + 1;
            while (*q && !(*q == *p && q[1] != *p)) q += (*q == *p) ? 2 : 1;
            if (*q) q++;
            if (!mmmdate(p, q - p, &o)) put(&o, p, q - p);
            p = q; strcpy(prev, "'");
        } else if (*p == '[') {
            const char *q = strchr(p, ']');
            if (!q) { put(&o, p++, 1); continue; }
            puts_(&o, "\""); put(&o, p + 1, q - p - 1); puts_(&o, "\""); p = q + 1; strcpy(prev, "id");
        } else if (*p == '#') {
            int n = datelit(p, &o);
            if (!n) put(&o, p, n = 1);
            p += n; strcpy(prev, "'");
        } else if (*p == '&') {
            puts_(&o, "||"); p++;
        } else if (*p == '+') {
            puts_(&o, strcmp(prev, "'") == 0 || *skipws(p + 1) == '\'' || joinedtext(p + 1) ? "||" : "+"); p++; strcpy(prev, "+");
        } else if (*p == '(') {
            if (depth < 63) limit[++depth] = 0;
            put(&o, p++, 1); strcpy(prev, "(");
        } else if (*p == ')') {
            if (depth > 0 && limit[depth]) { char l[32]; snprintf(l, sizeof l, " LIMIT %d", limit[depth]); puts_(&o, l); }
            if (depth > 0) depth--;
            put(&o, p++, 1); strcpy(prev, ")");
        } else if (isalpha((unsigned char)*p) || *p == '_') {
            const char *w = p; while (isid(*p)) p++;
            size_t n = p - w;
            const char *nx = skipws(p);
            if (wordeq(w, n, "delete") && *nx == '*') { puts_(&o, "DELETE"); p = nx + 1; }
            else if (wordeq(w, n, "top") && (!strcmp(prev, "select") || !strcmp(prev, "distinct")) && isdigit((unsigned char)*nx)) {
                limit[depth] = atoi(nx); p = nx; while (isdigit((unsigned char)*p)) p++;
                continue;
            } else if (wordeq(w, n, "dbo") && *p == '.') { p++; continue; }
            else if ((wordeq(w, n, "left") || wordeq(w, n, "right") || wordeq(w, n, "isnull")) && *nx == '(') { puts_(&o, "j"); put(&o, w, n); }
            else if ((wordeq(w, n, "dateadd") || wordeq(w, n, "datediff") || wordeq(w, n, "datepart") || wordeq(w, n, "convert")) && *nx == '(') {
                /* (keywords in SQLite) */
                /* the first argument is a bare date part or type name: pass it as a string */
                const char *a = skipws(nx + 1), *ae = a;
                while (isid(*ae)) ae++;
                if (*ae == '(') { const char *c = strchr(ae, ')'); if (c) ae = c + 1; }
                put(&o, w, n); puts_(&o, "('"); put(&o, a, ae - a); puts_(&o, "'");
                if (depth < 63) limit[++depth] = 0;
                p = ae;
            } else if (ddl && wordeq(w, n, "number")) puts_(&o, "NUMERIC");
            else if (ddl && wordeq(w, n, "memo")) puts_(&o, "TEXT");
            else if (ddl && wordeq(w, n, "yes") && strncasecmp(p, "/no", 3) == 0) { puts_(&o, "INTEGER"); p += 3; }
            else put(&o, w, n);
            snprintf(prev, sizeof prev, "%.*s", (int)(n < 31 ? n : 31), w);
            for (char *c = prev; *c; c++) *c = tolower((unsigned char)*c);
        } else if (isdigit((unsigned char)*p)) {
            const char *w = p; while (isid(*p) || *p == '.') p++;
            put(&o, w, p - w); strcpy(prev, "0");
        } else {
            if (!isspace((unsigned char)*p)) snprintf(prev, sizeof prev, "%c", *p);
            put(&o, p++, 1);
        }
    }
    while (o.n && (isspace((unsigned char)o.p[o.n - 1]) || o.p[o.n - 1] == ';')) o.p[--o.n] = 0;
    if (limit[0]) { char l[32]; snprintf(l, sizeof l, " LIMIT %d", limit[0]); puts_(&o, l); }

    /* IF [NOT] EXISTS (...) <statement>: the test is on the same table the statement makes or drops */
    char *r = o.p, *body = o.p;
    int ifne = 0;
    const char *t = skipws(r);
    if (strncasecmp(t, "if", 2) == 0 && !isid(t[2])) {
        t = skipws(t + 2);
        if (strncasecmp(t, "not", 3) == 0 && !isid(t[3])) { ifne = 1; t = skipws(t + 3); }
        t = skipws(t + 6); /* exists */
        int d = 0;
        do { if (*t == '(') d++; else if (*t == ')') d--; t++; } while (*t && d);
        body = (char *)skipws(t);
    }
    Buf b = {0};
    long into = strncasecmp(skipws(body), "select", 6) == 0 ? findkw(body, "into") : -1;
    if (into >= 0) { /* SELECT ... INTO t FROM ... -> CREATE TABLE t AS SELECT ... FROM ... */
        const char *nm = skipws(body + into + 4), *ne = nm;
        while (*ne && !isspace((unsigned char)*ne)) ne++;
        puts_(&b, ifne ? "CREATE TABLE IF NOT EXISTS " : "CREATE TABLE "); put(&b, nm, ne - nm);
        puts_(&b, " AS "); put(&b, body, into); puts_(&b, ne);
    } else if (body != r && !ifne && strncasecmp(skipws(body), "drop table", 10) == 0) {
        puts_(&b, "DROP TABLE IF EXISTS "); puts_(&b, skipws(skipws(body) + 10));
    } else puts_(&b, body);
    free(r);
    return updfrom(b.p);
}

/* Text parameters: the driver's bindings are noted, and at SQLExecDirect a bound text 'dd-MMM-yyyy' of
 * that statement's ? becomes yyyy-mm-dd in its buffer, as such a literal does (SQL Server reads both as dates). */
static struct { SQLHSTMT st; SQLUSMALLINT n; SQLSMALLINT c; SQLPOINTER buf; SQLLEN *ind; } binds[256];
static unsigned nbinds;
SQLRETURN SQL_API SQLBindParameter(SQLHSTMT st, SQLUSMALLINT n, SQLSMALLINT io, SQLSMALLINT c, SQLSMALLINT type, SQLULEN size,
                                   SQLSMALLINT scale, SQLPOINTER buf, SQLLEN max, SQLLEN *ind) {
    static SQLRETURN (*f)(SQLHSTMT, SQLUSMALLINT, SQLSMALLINT, SQLSMALLINT, SQLSMALLINT, SQLULEN, SQLSMALLINT, SQLPOINTER, SQLLEN, SQLLEN *);
    if (!f) f = real("SQLBindParameter");
    unsigned i = 0;
    while (i < 256 && !(binds[i].st == st && binds[i].n == n)) i++;
    if (i == 256) i = nbinds++ % 256;
    binds[i].st = st; binds[i].n = n; binds[i].c = c; binds[i].buf = buf; binds[i].ind = ind;
    return f(st, n, io, c, type, size, scale, buf, max, ind);
}
static void textdates(SQLHSTMT st, const char *sql) {
    int np = 0;
    for (const char *p = sql; *p; p++)
        if (*p == '\'' || *p == '"') { char q = *p; while (*++p && *p != q); if (!*p) break; }
        else np += *p == '?';
    for (unsigned i = 0; np && i < 256; i++) {
        int w = binds[i].c == SQL_C_WCHAR;
        if (binds[i].st != st || binds[i].n > np || !binds[i].buf || (!w && binds[i].c != SQL_C_CHAR)) continue;
        SQLLEN len = binds[i].ind && *binds[i].ind >= 0 ? *binds[i].ind >> w : -1;
        char in[16] = "'"; Buf o = {0};
        int k = 0;
        for (; k < 12 && (len < 0 || k < len); k++) {
            unsigned ch = w ? ((SQLWCHAR *)binds[i].buf)[k] : ((unsigned char *)binds[i].buf)[k];
            if (!ch || ch > 127) break;
            in[k + 1] = ch;
        }
        in[k + 1] = '\'';
        if ((len >= 0 && k != len) || !mmmdate(in, k + 2, &o)) { free(o.p); continue; }
        for (int j = 0; j <= 10; j++) /* 10 characters and the 0 after them, in place of 11 */
            if (w) ((SQLWCHAR *)binds[i].buf)[j] = j < 10 ? o.p[j + 1] : 0; else ((char *)binds[i].buf)[j] = j < 10 ? o.p[j + 1] : 0;
        if (binds[i].ind && *binds[i].ind >= 0) *binds[i].ind = 10 << w;
        free(o.p);
    }
}

/* Where a line of a batch starts an UPDATE, INSERT or DELETE (outside quotes and parentheses), the
 * start of that next statement; else NULL. SQLite's driver takes one statement a call. */
static char *nextstmt(char *s) {
    int depth = 0;
    if (kw(skipws(s), "create")) return NULL;
    for (char *p = s; *p; p++) {
        if (*p == '\'' || *p == '"' || *p == '[') { char q = *p == '[' ? ']' : *p; while (*++p && *p != q); if (!*p) break; }
        else if (*p == '(') depth++;
        else if (*p == ')') depth--;
        else if (!depth && (*p == '\n' || *p == '\r')) {
            char *w = (char *)skipws(p);
            if (kw(w, "update") || kw(w, "insert") || kw(w, "delete")) return w;
        }
    }
    return NULL;
}

#define WRAP(NAME, BATCH)                                                            \
    SQLRETURN SQL_API NAME(SQLHSTMT stmt, SQLCHAR *sql, SQLINTEGER len) {            \
        static SQLRETURN (*f)(SQLHSTMT, SQLCHAR *, SQLINTEGER);                      \
        if (!f) f = real(#NAME);                                                     \
        char *s = len == SQL_NTS ? strdup((char *)sql) : strndup((char *)sql, len);  \
        SQLRETURN r;                                                                 \
        if (BATCH) textdates(stmt, s);                                               \
        for (char *p = s, *e;; p = e) { /* a batch: each statement in turn */        \
            if ((e = BATCH ? nextstmt(p) : NULL)) e[-1] = 0;                         \
            char *t = translate(p);                                                  \
            if (getenv("ODBCSTUB_TRACE")) fprintf(stderr, "odbcstub: %s\n", t);      \
            r = f(stmt, (SQLCHAR *)t, SQL_NTS);                                      \
            free(t);                                                                 \
            if (!e || !SQL_SUCCEEDED(r)) break;                                      \
            ((SQLRETURN (*)(SQLHSTMT, SQLUSMALLINT))real("SQLFreeStmt"))(stmt, SQL_CLOSE); \
        }                                                                            \
        free(s);                                                                     \
        return r;                                                                    \
    }
WRAP(SQLExecDirect, 1)
WRAP(SQLPrepare, 0)

/* ---------- SQL functions (the SQLite extension) ---------- */

static int parsedate(const char *s, int *Y, int *M, int *D, int *h, int *m, int *sec) {
    int a, b, c, n = 0; char s1, s2;
    *h = *m = *sec = 0;
    if (sscanf(s, " %d%c%d%c%d%n", &a, &s1, &b, &s2, &c, &n) < 5 || s1 != s2 || !strchr("-/.", s1)) return 0;
    if (a > 999) { *Y = a; *M = b; *D = c; }
    else if (s1 == '/' && a <= 12) { *M = a; *D = b; *Y = c; }
    else { *D = a; *M = b; *Y = c; }
    s += n; while (*s == ' ' || *s == 'T') s++;
    if (*s) {
        sscanf(s, "%d:%d:%d", h, m, sec);
        if (strcasestr(s, "PM") && *h < 12) *h += 12;
        if (strcasestr(s, "AM") && *h == 12) *h = 0;
    }
    return *M >= 1 && *M <= 12 && *D >= 1 && *D <= 31;
}

static int argdate(sqlite3_value *v, struct tm *tm) {
    const char *s = (const char *)sqlite3_value_text(v);
    int Y, M, D, h, m, sec;
    if (!s || !parsedate(s, &Y, &M, &D, &h, &m, &sec)) return 0;
    memset(tm, 0, sizeof *tm);
    tm->tm_year = Y - 1900; tm->tm_mon = M - 1; tm->tm_mday = D; tm->tm_hour = h; tm->tm_min = m; tm->tm_sec = sec;
    return 1;
}
static void resdate(sqlite3_context *c, struct tm *tm) {
    char b[32];
    time_t t = timegm(tm); gmtime_r(&t, tm);
    strftime(b, sizeof b, "%Y-%m-%d %H:%M:%S", tm);
    sqlite3_result_text(c, b, -1, SQLITE_TRANSIENT);
}
/* date part names of DATEADD/DATEDIFF (T-SQL) and DateAdd (Jet) -> seconds, or 0 months / -1 years */
static long part(const char *p) {
    static const char *n[][2] = {{"year", "Y"}, {"yy", "Y"}, {"yyyy", "Y"}, {"month", "M"}, {"mm", "M"}, {"m", "M"},
        {"day", "86400"}, {"dd", "86400"}, {"d", "86400"}, {"y", "86400"}, {"week", "604800"}, {"wk", "604800"}, {"ww", "604800"},
        {"hour", "3600"}, {"hh", "3600"}, {"h", "3600"}, {"minute", "60"}, {"mi", "60"}, {"n", "60"}, {"second", "1"}, {"ss", "1"}, {"s", "1"}};
    for (size_t i = 0; p && i < sizeof n / sizeof *n; i++)
        if (strcasecmp(p, n[i][0]) == 0) return n[i][1][0] == 'Y' ? -1 : n[i][1][0] == 'M' ? 0 : atol(n[i][1]);
    return 86400;
}

static void f_getdate(sqlite3_context *c, int n, sqlite3_value **v) {
    time_t t = time(NULL); struct tm tm; char b[32];
    localtime_r(&t, &tm); strftime(b, sizeof b, "%Y-%m-%d %H:%M:%S", &tm);
    sqlite3_result_text(c, b, -1, SQLITE_TRANSIENT);
}
static void f_dateadd(sqlite3_context *c, int n, sqlite3_value **v) {
    struct tm tm; long p = part((const char *)sqlite3_value_text(v[0]));
    int k = sqlite3_value_int(v[1]);
    if (!argdate(v[2], &tm)) { sqlite3_result_null(c); return; }
    if (p == -1) tm.tm_year += k; else if (p == 0) tm.tm_mon += k; else tm.tm_sec += k * p;
    resdate(c, &tm);
}
static void f_datediff(sqlite3_context *c, int n, sqlite3_value **v) {
    struct tm a, b; long p = part((const char *)sqlite3_value_text(v[0]));
    if (!argdate(v[1], &a) || !argdate(v[2], &b)) { sqlite3_result_null(c); return; }
    if (p <= 0) { long m = (b.tm_year - a.tm_year) * 12 + b.tm_mon - a.tm_mon; sqlite3_result_int64(c, p ? m / 12 : m); return; }
    if (p >= 86400) { a.tm_hour = a.tm_min = a.tm_sec = b.tm_hour = b.tm_min = b.tm_sec = 0; }
    else if (p >= 60) { a.tm_sec = b.tm_sec = 0; }
    sqlite3_result_int64(c, (long)difftime(timegm(&b), timegm(&a)) / p);
}
/* Format(value, pattern): date patterns (dd, MM, MMM, yyyy, yy, HH, hh, mm, ss, tt) or 0.00 */
static void f_format(sqlite3_context *c, int n, sqlite3_value **v) {
    const char *f = (const char *)sqlite3_value_text(v[1]);
    struct tm tm; Buf o = {0};
    static const char *mon[] = {"Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"};
    if (sqlite3_value_type(v[0]) == SQLITE_NULL || !f) { sqlite3_result_null(c); return; }
    if (sqlite3_value_type(v[0]) != SQLITE_TEXT || !argdate(v[0], &tm)) {
        const char *dot = strchr(f, '.'); char b[64];
        snprintf(b, sizeof b, "%.*f", dot ? (int)strspn(dot + 1, "0#") : 0, sqlite3_value_double(v[0]));
        sqlite3_result_text(c, b, -1, SQLITE_TRANSIENT); return;
    }
    puts_(&o, "");
    for (const char *p = f; *p;) {
        char b[16]; size_t k = strspn(p, (char[]){*p, 0});
        int h12 = tm.tm_hour % 12 ? tm.tm_hour % 12 : 12;
        switch (*p) {
        case 'y': snprintf(b, sizeof b, k >= 4 ? "%04d" : "%02d", k >= 4 ? tm.tm_year + 1900 : tm.tm_year % 100); break;
        case 'M': if (k >= 3) snprintf(b, sizeof b, "%s", mon[tm.tm_mon]); else snprintf(b, sizeof b, k == 2 ? "%02d" : "%d", tm.tm_mon + 1); break;
        case 'd': snprintf(b, sizeof b, k == 2 ? "%02d" : "%d", tm.tm_mday); break;
        case 'H': snprintf(b, sizeof b, k == 2 ? "%02d" : "%d", tm.tm_hour); break;
        case 'h': snprintf(b, sizeof b, k == 2 ? "%02d" : "%d", h12); break;
        case 'm': snprintf(b, sizeof b, k == 2 ? "%02d" : "%d", tm.tm_min); break;
        case 's': snprintf(b, sizeof b, k == 2 ? "%02d" : "%d", tm.tm_sec); break;
        case 't': snprintf(b, sizeof b, "%s", tm.tm_hour < 12 ? "AM" : "PM"); break;
        default: snprintf(b, sizeof b, "%.*s", (int)k, p);
        }
        puts_(&o, b); p += k;
    }
    sqlite3_result_text(c, o.p, -1, free);
}
/* CONVERT(type, value[, style]): text types (style 103 = dd/mm/yyyy), float/int, datetime */
static void f_convert(sqlite3_context *c, int n, sqlite3_value **v) {
    const char *t = (const char *)sqlite3_value_text(v[0]); struct tm tm;
    if (sqlite3_value_type(v[1]) == SQLITE_NULL) { sqlite3_result_null(c); return; }
    if (strcasestr(t, "char")) {
        if (n > 2 && sqlite3_value_int(v[2]) == 103 && argdate(v[1], &tm)) {
            char b[16]; strftime(b, sizeof b, "%d/%m/%Y", &tm);
            sqlite3_result_text(c, b, -1, SQLITE_TRANSIENT);
        } else sqlite3_result_text(c, (const char *)sqlite3_value_text(v[1]), -1, SQLITE_TRANSIENT);
    } else if (strcasestr(t, "int")) sqlite3_result_int64(c, sqlite3_value_int64(v[1]));
    else if (strcasestr(t, "date") && argdate(v[1], &tm)) resdate(c, &tm);
    else sqlite3_result_double(c, sqlite3_value_double(v[1]));
}
/* Val: the number at the start of the text (blank -> 0) */
static void f_val(sqlite3_context *c, int n, sqlite3_value **v) {
    const char *s = (const char *)sqlite3_value_text(v[0]);
    if (!s) { sqlite3_result_null(c); return; }
    double d = strtod(s, NULL);
    if (d == (long long)d) sqlite3_result_int64(c, (long long)d); else sqlite3_result_double(c, d);
}
static void f_text(sqlite3_context *c, int n, sqlite3_value **v) { /* CStr: 5.0 -> "5" */
    double d = sqlite3_value_double(v[0]); char b[32];
    if (sqlite3_value_type(v[0]) == SQLITE_NULL) sqlite3_result_null(c);
    else if (sqlite3_value_type(v[0]) == SQLITE_FLOAT) { snprintf(b, sizeof b, "%.15g", d); sqlite3_result_text(c, b, -1, SQLITE_TRANSIENT); }
    else sqlite3_result_text(c, (const char *)sqlite3_value_text(v[0]), -1, SQLITE_TRANSIENT);
}
static void f_len(sqlite3_context *c, int n, sqlite3_value **v) {
    const unsigned char *s = sqlite3_value_text(v[0]); long k = 0;
    if (!s) { sqlite3_result_null(c); return; }
    for (; *s; s++) k += (*s & 0xC0) != 0x80;
    sqlite3_result_int64(c, k);
}
/* Mid(s, start[, length]), Left(s, n), Right(s, n) on characters */
static void sub(sqlite3_context *c, sqlite3_value *sv, long from, long len) {
    const unsigned char *s = sqlite3_value_text(sv), *b, *e;
    if (!s) { sqlite3_result_null(c); return; }
    long k = 0;
    for (b = s; *b && k < from; b++) if ((b[1] & 0xC0) != 0x80) k++;
    for (e = b, k = 0; *e && (len < 0 || k < len); e++) if ((e[1] & 0xC0) != 0x80) k++;
    sqlite3_result_text(c, (const char *)b, e - b, SQLITE_TRANSIENT);
}
static void f_mid(sqlite3_context *c, int n, sqlite3_value **v) { sub(c, v[0], sqlite3_value_int(v[1]) - 1, n > 2 ? sqlite3_value_int(v[2]) : -1); }
static void f_left(sqlite3_context *c, int n, sqlite3_value **v) { sub(c, v[0], 0, sqlite3_value_int(v[1])); }
static void f_right(sqlite3_context *c, int n, sqlite3_value **v) {
    const unsigned char *s = sqlite3_value_text(v[0]); long k = 0, r = sqlite3_value_int(v[1]);
    if (s) for (; *s; s++) k += (*s & 0xC0) != 0x80;
    sub(c, v[0], k > r ? k - r : 0, -1);
}
/* IsNull(x) (Jet, 1 argument) or ISNULL(x, y) (T-SQL) */
static void f_isnull(sqlite3_context *c, int n, sqlite3_value **v) {
    if (n == 1) sqlite3_result_int(c, sqlite3_value_type(v[0]) == SQLITE_NULL);
    else sqlite3_result_value(c, sqlite3_value_type(v[0]) == SQLITE_NULL ? v[1] : v[0]);
}
/* PATINDEX('%text%', s): 1-based place of text in s, any letter case; 0 if absent */
static void f_patindex(sqlite3_context *c, int n, sqlite3_value **v) {
    const char *p = (const char *)sqlite3_value_text(v[0]), *s = (const char *)sqlite3_value_text(v[1]);
    if (!p || !s) { sqlite3_result_null(c); return; }
    char *q = strdup(p + (*p == '%')); size_t l = strlen(q);
    if (l && q[l - 1] == '%') q[--l] = 0;
    const char *f = strcasestr(s, q);
    sqlite3_result_int64(c, f ? f - s + 1 : 0);
    free(q);
}

int sqlite3_extension_init(sqlite3 *db, char **err, const sqlite3_api_routines *api) {
    SQLITE_EXTENSION_INIT2(api);
    static const struct { const char *name; int n; void (*f)(sqlite3_context *, int, sqlite3_value **); } fs[] = {
        {"getdate", 0, f_getdate}, {"now", 0, f_getdate}, {"dateadd", 3, f_dateadd}, {"datediff", 3, f_datediff},
        {"format", 2, f_format}, {"convert", 2, f_convert}, {"convert", 3, f_convert}, {"val", 1, f_val},
        {"cstr", 1, f_text}, {"len", 1, f_len}, {"mid", 2, f_mid}, {"mid", 3, f_mid}, {"jleft", 2, f_left},
        {"jright", 2, f_right}, {"jisnull", 1, f_isnull}, {"jisnull", 2, f_isnull}, {"patindex", 2, f_patindex}};
    for (size_t i = 0; i < sizeof fs / sizeof *fs; i++)
        sqlite3_create_function(db, fs[i].name, fs[i].n, SQLITE_UTF8 | SQLITE_DETERMINISTIC * (fs[i].f != f_getdate), NULL, fs[i].f, NULL, NULL);
    sqlite3_exec(db, "CREATE TEMP VIEW IF NOT EXISTS sysobjects AS SELECT name, 'U' AS xtype FROM main.sqlite_master WHERE type='table'", NULL, NULL, NULL);
    sqlite3_exec(db, "CREATE TEMP VIEW IF NOT EXISTS MSysObjects AS SELECT name AS Name, 1 AS Type, 0 AS Flags FROM main.sqlite_master WHERE type='table'", NULL, NULL, NULL);
    return SQLITE_OK;
}
