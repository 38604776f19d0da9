/* odbc32.c - stand-in for odbc32.dll and for the SQL Anywhere server behind it.
 *
 * Mono loads this library in place of odbc32.dll for 011_hli2odbc4 and 039_torrarix (dllmap in
 * stubs/odbc/dllmap.config), and in place of libodbc.so.2 for System.Data.Odbc (the dllmap in
 * /etc/mono/assemblies/System.Data that db/setup.sh writes). MariaDB stands in for SQL Anywhere:
 * every ODBC call that their Declares and System.Data.Odbc make is handed on to unixODBC
 * (libodbc.so.2); on the way
 *  - statement text gets the SQL Anywhere forms that MariaDB lacks rewritten (rewrite below),
 *  - SQLError gives the SQL Anywhere native codes that the callers test (sa_code below; the
 *    callers of System.Data.Odbc test the SQLSTATE only),
 *  - ANSI statement text (UTF-8 from Mono) goes on through the wide calls, so that it does not
 *    depend on the connection's character set.
 * Built by gcc from stubs/odbc/odbc32.targets.
 */
#include <ctype.h>
#include <dlfcn.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sql.h>
#include <sqlext.h>
#include <sqlucode.h>

static void *sym(const char *name)
{
    static void *odbc;
    void *p;
    if (!odbc && !(odbc = dlopen("libodbc.so.2", RTLD_NOW | RTLD_LOCAL))) {
        fprintf(stderr, "odbc32: %s\n", dlerror());
        abort();
    }
    if (!(p = dlsym(odbc, name))) {
        fprintf(stderr, "odbc32: %s\n", dlerror());
        abort();
    }
    return p;
}

#define FWD(name, types, ...) do { \
        static SQLRETURN (*p) types; \
        if (!p) p = (SQLRETURN (*) types) sym(#name); \
        return p(__VA_ARGS__); \
    } while (0)

/* ---- growing text buffer ---- */
typedef struct { char *s; size_t n, cap; } buf_t;

static void put(buf_t *b, const char *s, size_t n)
{
    if (b->n + n + 1 > b->cap) {
        b->cap = (b->n + n + 1) * 2;
        b->s = realloc(b->s, b->cap);
    }
    memcpy(b->s + b->n, s, n);
    b->n += n;
    b->s[b->n] = 0;
}
static void puts_(buf_t *b, const char *s) { put(b, s, strlen(s)); }

static void put_utf8(buf_t *b, unsigned c)
{
    char u[4];
    if (c < 0x80) { u[0] = c; put(b, u, 1); }
    else if (c < 0x800) { u[0] = 0xC0 | c >> 6; u[1] = 0x80 | (c & 0x3F); put(b, u, 2); }
    else if (c < 0x10000) { u[0] = 0xE0 | c >> 12; u[1] = 0x80 | (c >> 6 & 0x3F); u[2] = 0x80 | (c & 0x3F); put(b, u, 3); }
    else { u[0] = 0xF0 | c >> 18; u[1] = 0x80 | (c >> 12 & 0x3F); u[2] = 0x80 | (c >> 6 & 0x3F); u[3] = 0x80 | (c & 0x3F); put(b, u, 4); }
}

/* ---- UTF-16 <-> UTF-8 ---- */
static char *from_wide(const SQLWCHAR *w, SQLINTEGER len)
{
    buf_t b = {0};
    SQLINTEGER i;
    if (len == SQL_NTS) for (len = 0; w[len]; len++) ;
    puts_(&b, "");
    for (i = 0; i < len; i++) {
        unsigned c = w[i];
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < len && w[i + 1] >= 0xDC00 && w[i + 1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (w[++i] - 0xDC00);
        put_utf8(&b, c);
    }
    return b.s;
}

static SQLWCHAR *to_wide(const char *s)
{
    size_t n = strlen(s), k = 0;
    SQLWCHAR *w = malloc((n + 1) * sizeof(SQLWCHAR));
    const unsigned char *p = (const unsigned char *)s;
    while (*p) {
        unsigned c = *p++;
        if (c >= 0xF0 && p[0] && p[1] && p[2]) { c = (c & 7) << 18 | (p[0] & 0x3F) << 12 | (p[1] & 0x3F) << 6 | (p[2] & 0x3F); p += 3; }
        else if (c >= 0xE0 && p[0] && p[1]) { c = (c & 0xF) << 12 | (p[0] & 0x3F) << 6 | (p[1] & 0x3F); p += 2; }
        else if (c >= 0xC0 && p[0]) { c = (c & 0x1F) << 6 | (p[0] & 0x3F); p += 1; }
        if (c >= 0x10000) { c -= 0x10000; w[k++] = 0xD800 + (c >> 10); c = 0xDC00 + (c & 0x3FF); }
        w[k++] = c;
    }
    w[k] = 0;
    return w;
}

/* ---- SQL Anywhere forms -> MariaDB ---- */

/* Case-insensitive match of word w at p, not preceded or followed by a name character. */
static int word_at(const char *start, const char *p, const char *w)
{
    size_t n = strlen(w);
    if (p > start && (isalnum((unsigned char)p[-1]) || p[-1] == '_' || p[-1] == '.')) return 0;
    if (strncasecmp(p, w, n)) return 0;
    return !(isalnum((unsigned char)p[n]) || p[n] == '_');
}

static const char *skip_ws(const char *p) { while (isspace((unsigned char)*p)) p++; return p; }

/* End of a bracketed argument list: p is after '('; returns the ')' or the end. */
static const char *close_paren(const char *p, const char **comma)
{
    int depth = 0;
    char q = 0;
    *comma = NULL;
    for (; *p; p++) {
        if (q) { if (*p == '\\' && p[1]) p++; else if (*p == q) q = 0; continue; }
        if (*p == '\'' || *p == '"') q = *p;
        else if (*p == '(') depth++;
        else if (*p == ')') { if (!depth--) return p; }
        else if (*p == ',' && !depth && !*comma) *comma = p;
    }
    return p;
}

static char *rewrite(const char *sql);

/* A copy of the text from a to b, rewritten itself. */
static char *sub(const char *a, const char *b)
{
    char *t = strndup(a, b - a), *r = rewrite(t);
    free(t);
    return r;
}

static char *rewrite(const char *sql)
{
    buf_t b = {0};
    const char *p = skip_ws(sql), *q;
    long limit = -1;
    char num[32];

    puts_(&b, "");
    /* set rowcount n */
    if (word_at(sql, p, "set") && word_at(sql, q = skip_ws(p + 3), "rowcount")) {
        long n = strtol(skip_ws(q + 8), NULL, 10);
        if (n > 0) { snprintf(num, sizeof num, "%ld", n); puts_(&b, "set sql_select_limit = "); puts_(&b, num); }
        else puts_(&b, "set sql_select_limit = default");
        return b.s;
    }
    /* grant connect to u identified by p / grant DBA to u / revoke DBA from u / revoke connect from u */
    if (word_at(sql, p, "grant") || word_at(sql, p, "revoke")) {
        int grant = tolower((unsigned char)*p) == 'g';
        q = skip_ws(p + (grant ? 5 : 6));
        if (word_at(sql, q, "connect")) {
            puts_(&b, grant ? "grant usage on *.*" : "drop user");
            p = skip_ws(q + 7);
            if (grant) p = skip_ws(p + 2), puts_(&b, " to ");   /* "to" */
            else p = skip_ws(p + 4), puts_(&b, " ");             /* "from" */
            puts_(&b, p);
            return b.s;
        }
        if (word_at(sql, q, "dba")) {
            p = skip_ws(skip_ws(q + 3) + (grant ? 2 : 4));
            puts_(&b, grant ? "grant all privileges on *.* to " : "revoke all privileges, grant option from ");
            puts_(&b, p);
            if (grant) puts_(&b, " with grant option");
            return b.s;
        }
    }
    /* select first n ... / select top n ... -> select ... limit n */
    if (word_at(sql, p, "select") && (word_at(sql, q = skip_ws(p + 6), "first") || word_at(sql, q, "top"))) {
        char *end;
        q = skip_ws(q + (tolower((unsigned char)*q) == 't' ? 3 : 5));
        limit = strtol(q, &end, 10);
        if (end == q) limit = 1; else q = end;
        put(&b, sql, p + 6 - sql);
        puts_(&b, " ");
        p = q;
    } else if (word_at(sql, p, "declare") && word_at(sql, q = skip_ws(p + 7), "local") && word_at(sql, q = skip_ws(q + 5), "temporary")) {
        puts_(&b, "create ");                   /* declare local temporary table t (...) */
        p = q;
    } else p = sql;

    while (*p) {
        const char *comma, *close;
        if (*p == '\'' || *p == '"') {          /* literal: only \xHH changes */
            char quote = *p;
            put(&b, p++, 1);
            while (*p && *p != quote) {
                if (*p == '\\' && quote == '\'' && (p[1] == 'x' || p[1] == 'X') && isxdigit((unsigned char)p[2]) && isxdigit((unsigned char)p[3])) {
                    char hex[3] = { p[2], p[3], 0 };
                    unsigned c = strtoul(hex, NULL, 16);
                    if (c == 0) puts_(&b, "\\0");
                    else if (c == '\'' || c == '\\' || c == '"') { put(&b, "\\", 1); put_utf8(&b, c); }
                    else put_utf8(&b, c);
                    p += 4;
                    continue;
                }
                if (*p == '\\' && p[1]) put(&b, p++, 1);
                else if (*p == quote && p[1] == quote) put(&b, p++, 1);
                put(&b, p++, 1);
            }
            if (*p) put(&b, p++, 1);
            continue;
        }
        if (isalpha((unsigned char)*p) || *p == '_') {
            const char *w = p, *a;
            while (isalnum((unsigned char)*p) || *p == '_' || (unsigned char)*p >= 0x80) p++;
            a = skip_ws(p);
            if (*a == '(' && !(w > sql && w[-1] == '.')) {
                size_t n = p - w;
                close = close_paren(a + 1, &comma);
                #define IS(name) (n == strlen(name) && !strncasecmp(w, name, n))
                if (IS("now") && *skip_ws(a + 1) == '*' && *skip_ws(skip_ws(a + 1) + 1) == ')') {
                    const char *o;
                    puts_(&b, "now()");
                    p = skip_ws(skip_ws(a + 1) + 1) + 1;
                    o = skip_ws(p);                 /* now(*) - n: n days, not n seconds */
                    if ((*o == '-' || *o == '+') && isdigit((unsigned char)*skip_ws(o + 1))) {
                        char *end;
                        long d = strtol(skip_ws(o + 1), &end, 10);
                        if (!isalnum((unsigned char)*end) && *end != '.') {
                            snprintf(num, sizeof num, " %c interval %ld day", *o, d);
                            puts_(&b, num);
                            p = end;
                        }
                    }
                    continue;
                }
                if (IS("list")) { puts_(&b, "group_concat"); continue; }
                if (IS("string")) { puts_(&b, "concat_ws(''"); p = a + 1; if (*skip_ws(p) != ')') puts_(&b, ","); continue; }
                if (IS("user_name") && *skip_ws(a + 1) == ')') { puts_(&b, "substring_index(user(),'@',1)"); p = skip_ws(a + 1) + 1; continue; }
                if (IS("db_name") && *skip_ws(a + 1) == ')') { puts_(&b, "database()"); p = skip_ws(a + 1) + 1; continue; }
                if (IS("db_property") && !strncasecmp(skip_ws(a + 1), "'File'", 6) && *close) { puts_(&b, "concat(@@datadir, database())"); p = close + 1; continue; }   /* the database's file */
                if (IS("unistr") && *skip_ws(a + 1) == '\'') {      /* UNISTR('\uXXXX..') */
                    const char *s = skip_ws(a + 1) + 1;
                    puts_(&b, "_utf16 X'");
                    while (*s && *s != '\'') {
                        if (*s == '\\' && s[1] == 'u') { put(&b, s + 2, 4); s += 6; }
                        else { snprintf(num, sizeof num, "%04X", (unsigned char)*s); puts_(&b, num); s++; }
                    }
                    puts_(&b, "'");
                    p = *close ? close + 1 : close;
                    continue;
                }
                if ((IS("minutes") || IS("seconds") || IS("hours") || IS("days") || IS("months")) && comma && *close) {
                    char unit[8];
                    char *x = sub(a + 1, comma), *y = sub(comma + 1, close);
                    snprintf(unit, sizeof unit, "%.*s", (int)n - 1, w);
                    if (IS("months")) {                     /* months(date, n): n months on */
                        puts_(&b, "date_add("); puts_(&b, x); puts_(&b, ", interval ("); puts_(&b, y); puts_(&b, ") month)");
                    } else {                                /* minutes(a, b): minutes from a to b */
                        puts_(&b, "timestampdiff("); puts_(&b, unit); puts_(&b, ", "); puts_(&b, x); puts_(&b, ", "); puts_(&b, y); puts_(&b, ")");
                    }
                    free(x); free(y);
                    p = close + 1;
                    continue;
                }
                #undef IS
            }
            if (p - w == 5 && !strncasecmp(w, "dummy", 5)) {      /* SQL Anywhere's one-row table */
                const char *f = w;
                while (f > sql && isspace((unsigned char)f[-1])) f--;
                if (f - sql >= 4 && word_at(sql, f - 4, "from")) { puts_(&b, "dual"); continue; }
            }
            put(&b, w, p - w);
            continue;
        }
        put(&b, p++, 1);
    }
    if (limit >= 0) {
        while (b.n && (isspace((unsigned char)b.s[b.n - 1]) || b.s[b.n - 1] == ';')) b.s[--b.n] = 0;
        snprintf(num, sizeof num, " limit %ld", limit);
        puts_(&b, num);
    }
    return b.s;
}

/* MariaDB's native error -> the SQL Anywhere code that the callers test. */
static SQLINTEGER sa_code(SQLINTEGER e)
{
    switch (e) {
    case 1022: case 1062: case 1586: return -193;   /* primary key not unique */
    case 1146: return -141;                         /* table not found */
    case 1054: return -143;                         /* column not found */
    case 1050: case 1060: case 1061: case 1396: return -110;  /* item already exists */
    case 1045: case 1698: return -103;              /* invalid user ID or password */
    case 1451: return -198;                         /* primary key referenced by foreign key */
    case 1452: return -194;                         /* no primary key value for foreign key */
    case 1048: case 1364: return -195;              /* column may not be NULL */
    case 1064: return -131;                         /* syntax error */
    case 1044: case 1142: case 1143: case 1227: case 1141: case 1147: return -121;  /* permission denied, none such to revoke */
    case 1205: return -210;                         /* row locked */
    case 1213: return -306;                         /* deadlock */
    case 2006: case 2013: return -308;              /* connection terminated */
    }
    return e;
}

/* ---- the calls of the Declares ---- */
SQLRETURN SQL_API SQLAllocEnv(SQLHENV *e) { FWD(SQLAllocEnv, (SQLHENV *), e); }
SQLRETURN SQL_API SQLFreeEnv(SQLHENV e) { FWD(SQLFreeEnv, (SQLHENV), e); }
SQLRETURN SQL_API SQLAllocConnect(SQLHENV e, SQLHDBC *d) { FWD(SQLAllocConnect, (SQLHENV, SQLHDBC *), e, d); }
SQLRETURN SQL_API SQLFreeConnect(SQLHDBC d) { FWD(SQLFreeConnect, (SQLHDBC), d); }
SQLRETURN SQL_API SQLConnect(SQLHDBC d, SQLCHAR *dsn, SQLSMALLINT n1, SQLCHAR *uid, SQLSMALLINT n2, SQLCHAR *pwd, SQLSMALLINT n3)
{ FWD(SQLConnect, (SQLHDBC, SQLCHAR *, SQLSMALLINT, SQLCHAR *, SQLSMALLINT, SQLCHAR *, SQLSMALLINT), d, dsn, n1, uid, n2, pwd, n3); }
SQLRETURN SQL_API SQLSetConnectOption(SQLHDBC d, SQLUSMALLINT o, SQLULEN v) { FWD(SQLSetConnectOption, (SQLHDBC, SQLUSMALLINT, SQLULEN), d, o, v); }
SQLRETURN SQL_API SQLDisconnect(SQLHDBC d) { FWD(SQLDisconnect, (SQLHDBC), d); }
SQLRETURN SQL_API SQLAllocStmt(SQLHDBC d, SQLHSTMT *s) { FWD(SQLAllocStmt, (SQLHDBC, SQLHSTMT *), d, s); }
SQLRETURN SQL_API SQLFreeStmt(SQLHSTMT s, SQLUSMALLINT o) { FWD(SQLFreeStmt, (SQLHSTMT, SQLUSMALLINT), s, o); }
SQLRETURN SQL_API SQLBindCol(SQLHSTMT s, SQLUSMALLINT c, SQLSMALLINT t, SQLPOINTER v, SQLLEN n, SQLLEN *ind)
{ FWD(SQLBindCol, (SQLHSTMT, SQLUSMALLINT, SQLSMALLINT, SQLPOINTER, SQLLEN, SQLLEN *), s, c, t, v, n, ind); }
SQLRETURN SQL_API SQLBindParameter(SQLHSTMT s, SQLUSMALLINT i, SQLSMALLINT io, SQLSMALLINT ct, SQLSMALLINT st, SQLULEN sz, SQLSMALLINT dd, SQLPOINTER v, SQLLEN n, SQLLEN *ind)
{ FWD(SQLBindParameter, (SQLHSTMT, SQLUSMALLINT, SQLSMALLINT, SQLSMALLINT, SQLSMALLINT, SQLULEN, SQLSMALLINT, SQLPOINTER, SQLLEN, SQLLEN *), s, i, io, ct, st, sz, dd, v, n, ind); }
SQLRETURN SQL_API SQLSetParam(SQLHSTMT s, SQLUSMALLINT i, SQLSMALLINT ct, SQLSMALLINT st, SQLULEN sz, SQLSMALLINT dd, SQLPOINTER v, SQLLEN *ind)
{ FWD(SQLSetParam, (SQLHSTMT, SQLUSMALLINT, SQLSMALLINT, SQLSMALLINT, SQLULEN, SQLSMALLINT, SQLPOINTER, SQLLEN *), s, i, ct, st, sz, dd, v, ind); }
SQLRETURN SQL_API SQLFetch(SQLHSTMT s) { FWD(SQLFetch, (SQLHSTMT), s); }
SQLRETURN SQL_API SQLExtendedFetch(SQLHSTMT s, SQLUSMALLINT t, SQLLEN r, SQLULEN *n, SQLUSMALLINT *st)
{ FWD(SQLExtendedFetch, (SQLHSTMT, SQLUSMALLINT, SQLLEN, SQLULEN *, SQLUSMALLINT *), s, t, r, n, st); }
/* The MariaDB driver takes the keyset size for the row array size, so a fetch would fill
   SQL_KEYSET_DRIVEN (-1) rows into one row's buffers: set the three statement attributes instead. */
SQLRETURN SQL_API SQLSetScrollOptions(SQLHSTMT s, SQLUSMALLINT c, SQLLEN k, SQLUSMALLINT r)
{
    static SQLRETURN (*set)(SQLHSTMT, SQLINTEGER, SQLPOINTER, SQLINTEGER);
    SQLULEN type = k == SQL_SCROLL_FORWARD_ONLY ? SQL_CURSOR_FORWARD_ONLY : k == SQL_SCROLL_STATIC ? SQL_CURSOR_STATIC
                 : k == SQL_SCROLL_DYNAMIC ? SQL_CURSOR_DYNAMIC : SQL_CURSOR_KEYSET_DRIVEN;
    SQLRETURN rc;
    if (!set) set = (SQLRETURN (*)(SQLHSTMT, SQLINTEGER, SQLPOINTER, SQLINTEGER)) sym("SQLSetStmtAttr");
    rc = set(s, SQL_ATTR_CONCURRENCY, (SQLPOINTER)(SQLULEN)c, 0);
    if (SQL_SUCCEEDED(rc)) rc = set(s, SQL_ATTR_CURSOR_TYPE, (SQLPOINTER)type, 0);
    if (SQL_SUCCEEDED(rc)) rc = set(s, SQL_ROWSET_SIZE, (SQLPOINTER)(SQLULEN)r, 0);
    return rc;
}
SQLRETURN SQL_API SQLNumResultCols(SQLHSTMT s, SQLSMALLINT *n) { FWD(SQLNumResultCols, (SQLHSTMT, SQLSMALLINT *), s, n); }
/* MariaDB names an expression column by its rewritten text, which may not fit the caller's name
   buffer: the name is cut to the buffer and the call succeeds, as it does for SQL Anywhere's names. */
SQLRETURN SQL_API SQLDescribeCol(SQLHSTMT s, SQLUSMALLINT c, SQLCHAR *name, SQLSMALLINT max, SQLSMALLINT *len, SQLSMALLINT *type, SQLULEN *size, SQLSMALLINT *scale, SQLSMALLINT *nullable)
{
    static SQLRETURN (*p)(SQLHSTMT, SQLUSMALLINT, SQLCHAR *, SQLSMALLINT, SQLSMALLINT *, SQLSMALLINT *, SQLULEN *, SQLSMALLINT *, SQLSMALLINT *);
    SQLRETURN rc;
    if (!p) p = (SQLRETURN (*)(SQLHSTMT, SQLUSMALLINT, SQLCHAR *, SQLSMALLINT, SQLSMALLINT *, SQLSMALLINT *, SQLULEN *, SQLSMALLINT *, SQLSMALLINT *)) sym("SQLDescribeCol");
    rc = p(s, c, name, max, len, type, size, scale, nullable);
    if (rc == SQL_SUCCESS_WITH_INFO && name && len && *len >= max) rc = SQL_SUCCESS;
    return rc;
}
SQLRETURN SQL_API SQLExecute(SQLHSTMT s) { FWD(SQLExecute, (SQLHSTMT), s); }
SQLRETURN SQL_API SQLTransact(SQLHENV e, SQLHDBC d, SQLUSMALLINT t) { FWD(SQLTransact, (SQLHENV, SQLHDBC, SQLUSMALLINT), e, d, t); }
SQLRETURN SQL_API SQLGetInfo(SQLHDBC d, SQLUSMALLINT t, SQLPOINTER v, SQLSMALLINT max, SQLSMALLINT *len)
{ FWD(SQLGetInfo, (SQLHDBC, SQLUSMALLINT, SQLPOINTER, SQLSMALLINT, SQLSMALLINT *), d, t, v, max, len); }
SQLRETURN SQL_API SQLTables(SQLHSTMT s, SQLCHAR *c, SQLSMALLINT nc, SQLCHAR *o, SQLSMALLINT no, SQLCHAR *t, SQLSMALLINT nt, SQLCHAR *ty, SQLSMALLINT nty)
{ FWD(SQLTables, (SQLHSTMT, SQLCHAR *, SQLSMALLINT, SQLCHAR *, SQLSMALLINT, SQLCHAR *, SQLSMALLINT, SQLCHAR *, SQLSMALLINT), s, c, nc, o, no, t, nt, ty, nty); }

SQLRETURN SQL_API SQLError(SQLHENV e, SQLHDBC d, SQLHSTMT s, SQLCHAR *state, SQLINTEGER *native, SQLCHAR *msg, SQLSMALLINT max, SQLSMALLINT *len)
{
    static SQLRETURN (*p)(SQLHENV, SQLHDBC, SQLHSTMT, SQLCHAR *, SQLINTEGER *, SQLCHAR *, SQLSMALLINT, SQLSMALLINT *);
    SQLRETURN rc;
    if (!p) p = sym("SQLError");
    rc = p(e, d, s, state, native, msg, max, len);
    if (SQL_SUCCEEDED(rc) && native) *native = sa_code(*native);
    return rc;
}

static SQLRETURN exec_wide(SQLHSTMT s, const char *sql, int prepare)
{
    static SQLRETURN (*ex)(SQLHSTMT, SQLWCHAR *, SQLINTEGER), (*pr)(SQLHSTMT, SQLWCHAR *, SQLINTEGER);
    char *r = rewrite(sql);
    SQLWCHAR *w = to_wide(r);
    SQLRETURN rc;
    if (!ex) { ex = sym("SQLExecDirectW"); pr = sym("SQLPrepareW"); }
    rc = prepare ? pr(s, w, SQL_NTS) : ex(s, w, SQL_NTS);
    free(w);
    free(r);
    return rc;
}

static char *ansi_text(SQLCHAR *t, SQLINTEGER n)
{
    return n == SQL_NTS ? strdup((char *)t) : strndup((char *)t, n);
}

/* SQL Anywhere takes UID="name";PWD="secret" (START USING DATABASE ... USER "name"): the quotes
   go, a doubled quote inside stands for one, and a value with ';' is put in braces. */
SQLRETURN SQL_API SQLDriverConnect(SQLHDBC d, SQLHWND w, SQLCHAR *in, SQLSMALLINT nin, SQLCHAR *out, SQLSMALLINT nmax, SQLSMALLINT *nout, SQLUSMALLINT c)
{
    static SQLRETURN (*p)(SQLHDBC, SQLHWND, SQLCHAR *, SQLSMALLINT, SQLCHAR *, SQLSMALLINT, SQLSMALLINT *, SQLUSMALLINT);
    char *s = ansi_text(in, nin), *t = s;
    buf_t b = {0};
    SQLRETURN rc;
    if (!p) p = sym("SQLDriverConnect");
    puts_(&b, "");
    while (*t) {
        char *eq = strchr(t, '=');
        if (!eq || eq[1] != '"') { char *semi = strchr(t, ';'); size_t n = semi ? (size_t)(semi + 1 - t) : strlen(t); put(&b, t, n); t += n; continue; }
        buf_t v = {0};
        put(&b, t, eq + 1 - t);
        puts_(&v, "");
        for (t = eq + 2; *t && !(*t == '"' && t[1] != '"'); t++) { put(&v, t, 1); if (*t == '"') t++; }
        if (*t) t++;
        if (strchr(v.s, ';')) { puts_(&b, "{"); puts_(&b, v.s); puts_(&b, "}"); } else puts_(&b, v.s);
        free(v.s);
        if (*t == ';') put(&b, t++, 1);
    }
    rc = p(d, w, (SQLCHAR *)b.s, SQL_NTS, out, nmax, nout, c);
    free(b.s);
    free(s);
    return rc;
}

SQLRETURN SQL_API SQLExecDirectW(SQLHSTMT s, SQLWCHAR *t, SQLINTEGER n)
{
    char *sql = from_wide(t, n);
    SQLRETURN rc = exec_wide(s, sql, 0);
    free(sql);
    return rc;
}

SQLRETURN SQL_API SQLExecDirect(SQLHSTMT s, SQLCHAR *t, SQLINTEGER n)
{
    char *sql = ansi_text(t, n);
    SQLRETURN rc = exec_wide(s, sql, 0);
    free(sql);
    return rc;
}

SQLRETURN SQL_API SQLPrepare(SQLHSTMT s, SQLCHAR *t, SQLINTEGER n)
{
    char *sql = ansi_text(t, n);
    SQLRETURN rc = exec_wide(s, sql, 1);
    free(sql);
    return rc;
}

/* ---- the calls of System.Data.Odbc ---- */
#define W_ SQLWCHAR *
SQLRETURN SQL_API SQLAllocHandle(SQLSMALLINT t, SQLHANDLE in, SQLHANDLE *out) { FWD(SQLAllocHandle, (SQLSMALLINT, SQLHANDLE, SQLHANDLE *), t, in, out); }
SQLRETURN SQL_API SQLFreeHandle(SQLSMALLINT t, SQLHANDLE h) { FWD(SQLFreeHandle, (SQLSMALLINT, SQLHANDLE), t, h); }
SQLRETURN SQL_API SQLSetEnvAttr(SQLHENV e, SQLINTEGER a, SQLPOINTER v, SQLINTEGER n) { FWD(SQLSetEnvAttr, (SQLHENV, SQLINTEGER, SQLPOINTER, SQLINTEGER), e, a, v, n); }
SQLRETURN SQL_API SQLSetConnectAttrW(SQLHDBC d, SQLINTEGER a, SQLPOINTER v, SQLINTEGER n) { FWD(SQLSetConnectAttrW, (SQLHDBC, SQLINTEGER, SQLPOINTER, SQLINTEGER), d, a, v, n); }
SQLRETURN SQL_API SQLGetConnectAttrW(SQLHDBC d, SQLINTEGER a, SQLPOINTER v, SQLINTEGER n, SQLINTEGER *len) { FWD(SQLGetConnectAttrW, (SQLHDBC, SQLINTEGER, SQLPOINTER, SQLINTEGER, SQLINTEGER *), d, a, v, n, len); }
SQLRETURN SQL_API SQLSetStmtAttrW(SQLHSTMT s, SQLINTEGER a, SQLPOINTER v, SQLINTEGER n) { FWD(SQLSetStmtAttrW, (SQLHSTMT, SQLINTEGER, SQLPOINTER, SQLINTEGER), s, a, v, n); }
SQLRETURN SQL_API SQLGetStmtAttrW(SQLHSTMT s, SQLINTEGER a, SQLPOINTER v, SQLINTEGER n, SQLINTEGER *len) { FWD(SQLGetStmtAttrW, (SQLHSTMT, SQLINTEGER, SQLPOINTER, SQLINTEGER, SQLINTEGER *), s, a, v, n, len); }
SQLRETURN SQL_API SQLSetDescFieldW(SQLHDESC h, SQLSMALLINT r, SQLSMALLINT f, SQLPOINTER v, SQLINTEGER n) { FWD(SQLSetDescFieldW, (SQLHDESC, SQLSMALLINT, SQLSMALLINT, SQLPOINTER, SQLINTEGER), h, r, f, v, n); }
SQLRETURN SQL_API SQLGetDescFieldW(SQLHDESC h, SQLSMALLINT r, SQLSMALLINT f, SQLPOINTER v, SQLINTEGER n, SQLINTEGER *len) { FWD(SQLGetDescFieldW, (SQLHDESC, SQLSMALLINT, SQLSMALLINT, SQLPOINTER, SQLINTEGER, SQLINTEGER *), h, r, f, v, n, len); }
SQLRETURN SQL_API SQLDriverConnectW(SQLHDBC d, SQLHWND w, W_ in, SQLSMALLINT nin, W_ out, SQLSMALLINT nmax, SQLSMALLINT *nout, SQLUSMALLINT c)
{ FWD(SQLDriverConnectW, (SQLHDBC, SQLHWND, W_, SQLSMALLINT, W_, SQLSMALLINT, SQLSMALLINT *, SQLUSMALLINT), d, w, in, nin, out, nmax, nout, c); }
SQLRETURN SQL_API SQLEndTran(SQLSMALLINT t, SQLHANDLE h, SQLSMALLINT c) { FWD(SQLEndTran, (SQLSMALLINT, SQLHANDLE, SQLSMALLINT), t, h, c); }
SQLRETURN SQL_API SQLGetInfoW(SQLHDBC d, SQLUSMALLINT t, SQLPOINTER v, SQLSMALLINT max, SQLSMALLINT *len) { FWD(SQLGetInfoW, (SQLHDBC, SQLUSMALLINT, SQLPOINTER, SQLSMALLINT, SQLSMALLINT *), d, t, v, max, len); }
SQLRETURN SQL_API SQLGetFunctions(SQLHDBC d, SQLUSMALLINT f, SQLUSMALLINT *v) { FWD(SQLGetFunctions, (SQLHDBC, SQLUSMALLINT, SQLUSMALLINT *), d, f, v); }
SQLRETURN SQL_API SQLGetDiagRecW(SQLSMALLINT t, SQLHANDLE h, SQLSMALLINT r, W_ state, SQLINTEGER *native, W_ msg, SQLSMALLINT max, SQLSMALLINT *len)
{ FWD(SQLGetDiagRecW, (SQLSMALLINT, SQLHANDLE, SQLSMALLINT, W_, SQLINTEGER *, W_, SQLSMALLINT, SQLSMALLINT *), t, h, r, state, native, msg, max, len); }
SQLRETURN SQL_API SQLGetDiagFieldW(SQLSMALLINT t, SQLHANDLE h, SQLSMALLINT r, SQLSMALLINT f, SQLPOINTER v, SQLSMALLINT max, SQLSMALLINT *len)
{ FWD(SQLGetDiagFieldW, (SQLSMALLINT, SQLHANDLE, SQLSMALLINT, SQLSMALLINT, SQLPOINTER, SQLSMALLINT, SQLSMALLINT *), t, h, r, f, v, max, len); }
SQLRETURN SQL_API SQLPrepareW(SQLHSTMT s, SQLWCHAR *t, SQLINTEGER n)
{
    char *sql = from_wide(t, n);
    SQLRETURN rc = exec_wide(s, sql, 1);
    free(sql);
    return rc;
}
SQLRETURN SQL_API SQLCancel(SQLHSTMT s) { FWD(SQLCancel, (SQLHSTMT), s); }
SQLRETURN SQL_API SQLCloseCursor(SQLHSTMT s) { FWD(SQLCloseCursor, (SQLHSTMT), s); }
SQLRETURN SQL_API SQLMoreResults(SQLHSTMT s) { FWD(SQLMoreResults, (SQLHSTMT), s); }
SQLRETURN SQL_API SQLRowCount(SQLHSTMT s, SQLLEN *n) { FWD(SQLRowCount, (SQLHSTMT, SQLLEN *), s, n); }
SQLRETURN SQL_API SQLGetData(SQLHSTMT s, SQLUSMALLINT c, SQLSMALLINT t, SQLPOINTER v, SQLLEN n, SQLLEN *ind)
{ FWD(SQLGetData, (SQLHSTMT, SQLUSMALLINT, SQLSMALLINT, SQLPOINTER, SQLLEN, SQLLEN *), s, c, t, v, n, ind); }
SQLRETURN SQL_API SQLColAttributeW(SQLHSTMT s, SQLUSMALLINT c, SQLUSMALLINT f, SQLPOINTER v, SQLSMALLINT max, SQLSMALLINT *len, SQLLEN *num)
{ FWD(SQLColAttributeW, (SQLHSTMT, SQLUSMALLINT, SQLUSMALLINT, SQLPOINTER, SQLSMALLINT, SQLSMALLINT *, SQLLEN *), s, c, f, v, max, len, num); }
SQLRETURN SQL_API SQLGetTypeInfo(SQLHSTMT s, SQLSMALLINT t) { FWD(SQLGetTypeInfo, (SQLHSTMT, SQLSMALLINT), s, t); }
SQLRETURN SQL_API SQLTablesW(SQLHSTMT s, W_ c, SQLSMALLINT nc, W_ o, SQLSMALLINT no, W_ t, SQLSMALLINT nt, W_ ty, SQLSMALLINT nty)
{ FWD(SQLTablesW, (SQLHSTMT, W_, SQLSMALLINT, W_, SQLSMALLINT, W_, SQLSMALLINT, W_, SQLSMALLINT), s, c, nc, o, no, t, nt, ty, nty); }
SQLRETURN SQL_API SQLColumnsW(SQLHSTMT s, W_ c, SQLSMALLINT nc, W_ o, SQLSMALLINT no, W_ t, SQLSMALLINT nt, W_ col, SQLSMALLINT ncol)
{ FWD(SQLColumnsW, (SQLHSTMT, W_, SQLSMALLINT, W_, SQLSMALLINT, W_, SQLSMALLINT, W_, SQLSMALLINT), s, c, nc, o, no, t, nt, col, ncol); }
SQLRETURN SQL_API SQLPrimaryKeysW(SQLHSTMT s, W_ c, SQLSMALLINT nc, W_ o, SQLSMALLINT no, W_ t, SQLSMALLINT nt)
{ FWD(SQLPrimaryKeysW, (SQLHSTMT, W_, SQLSMALLINT, W_, SQLSMALLINT, W_, SQLSMALLINT), s, c, nc, o, no, t, nt); }
SQLRETURN SQL_API SQLStatisticsW(SQLHSTMT s, W_ c, SQLSMALLINT nc, W_ o, SQLSMALLINT no, W_ t, SQLSMALLINT nt, SQLUSMALLINT u, SQLUSMALLINT r)
{ FWD(SQLStatisticsW, (SQLHSTMT, W_, SQLSMALLINT, W_, SQLSMALLINT, W_, SQLSMALLINT, SQLUSMALLINT, SQLUSMALLINT), s, c, nc, o, no, t, nt, u, r); }
SQLRETURN SQL_API SQLSpecialColumnsW(SQLHSTMT s, SQLUSMALLINT i, W_ c, SQLSMALLINT nc, W_ o, SQLSMALLINT no, W_ t, SQLSMALLINT nt, SQLUSMALLINT sc, SQLUSMALLINT nu)
{ FWD(SQLSpecialColumnsW, (SQLHSTMT, SQLUSMALLINT, W_, SQLSMALLINT, W_, SQLSMALLINT, W_, SQLSMALLINT, SQLUSMALLINT, SQLUSMALLINT), s, i, c, nc, o, no, t, nt, sc, nu); }
SQLRETURN SQL_API SQLProceduresW(SQLHSTMT s, W_ c, SQLSMALLINT nc, W_ o, SQLSMALLINT no, W_ pr, SQLSMALLINT np)
{ FWD(SQLProceduresW, (SQLHSTMT, W_, SQLSMALLINT, W_, SQLSMALLINT, W_, SQLSMALLINT), s, c, nc, o, no, pr, np); }
SQLRETURN SQL_API SQLProcedureColumnsW(SQLHSTMT s, W_ c, SQLSMALLINT nc, W_ o, SQLSMALLINT no, W_ pr, SQLSMALLINT np, W_ col, SQLSMALLINT ncol)
{ FWD(SQLProcedureColumnsW, (SQLHSTMT, W_, SQLSMALLINT, W_, SQLSMALLINT, W_, SQLSMALLINT, W_, SQLSMALLINT), s, c, nc, o, no, pr, np, col, ncol); }
