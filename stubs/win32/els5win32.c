/*
 * els5win32.c - stand-in for the Windows DLLs that the parts call through Declare statements:
 * kernel32, advapi32, user32, shell32 and the NT-service helpers vbntsvc.dll / vbntsvc5.dll.
 * Mono loads it in their place through the dllmaps that win32.targets writes beside each assembly.
 * Only the calls that jobs make are here.
 *  - ini files, global atoms (one table for all processes of this user on this machine, in
 *    /dev/shm), GetTickCount, GetComputerName, GetUserName, Sleep, FormatMessage, RtlMoveMemory,
 *    GetDriveType, VarPtr, the CRC-16 of the devices and the DIALOGS packet framing do their work;
 *    DestroyIcon frees the icon that Mono's Bitmap.GetHicon made (a libgdiplus image).
 *  - The Windows desktop, the service manager, the registry and network browsing are not rebuilt:
 *    a window search finds no window, a service is not installed, a registry key is not there,
 *    a network browse finds nothing.
 * Strings arrive as Mono passes ANSI strings on Linux (UTF-8).
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <dirent.h>
#include <dlfcn.h>
#include <errno.h>
#include <fcntl.h>
#include <pwd.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/file.h>
#include <sys/mman.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>

#define EXPORT __attribute__((visibility("default")))

/* ---------------------------------------------------------------- file names */

/* Windows path -> existing Linux path: backslashes, a drive letter and the case of each part that
   differs from the disk are mended; parts not on disk are kept as written. */
static void resolve_path(const char *in, char *out, size_t outsz)
{
    char p[4096], cur[4096];
    size_t n = 0;
    if (isalpha((unsigned char)in[0]) && in[1] == ':') in += 2;
    for (; *in && n < sizeof p - 1; in++) {
        char c = (*in == '\\') ? '/' : *in;
        if (c == '/' && n > 0 && p[n - 1] == '/') continue;
        p[n++] = c;
    }
    p[n] = 0;
    if (access(p, F_OK) == 0 || strchr(p, '/') == NULL) {
        snprintf(out, outsz, "%s", p);
        return;
    }
    strcpy(cur, p[0] == '/' ? "" : ".");
    char *save, *part = strtok_r(p, "/", &save);
    while (part) {
        char next[4096];
        snprintf(next, sizeof next, "%s/%s", cur, part);
        if (access(next, F_OK) != 0) {
            DIR *d = opendir(cur[0] ? cur : "/");
            struct dirent *e;
            while (d && (e = readdir(d)) != NULL)
                if (strcasecmp(e->d_name, part) == 0) {
                    snprintf(next, sizeof next, "%s/%s", cur, e->d_name);
                    break;
                }
            if (d) closedir(d);
        }
        snprintf(cur, sizeof cur, "%s", next);
        part = strtok_r(NULL, "/", &save);
    }
    snprintf(out, outsz, "%s", strncmp(cur, "./", 2) == 0 ? cur + 2 : cur);
}

/* ---------------------------------------------------------------- ini files */

typedef struct { char *text; size_t len; } buf_t;

static int ini_open(const char *file, int lock, int create, buf_t *b)
{
    char path[4096];
    resolve_path(file, path, sizeof path);
    int fd = open(path, lock == LOCK_SH ? O_RDONLY : create ? O_RDWR | O_CREAT : O_RDWR, 0666);
    b->text = NULL;
    b->len = 0;
    if (fd < 0) return -1;
    flock(fd, lock);
    struct stat st;
    fstat(fd, &st);
    b->text = malloc(st.st_size + 1);
    ssize_t r = pread(fd, b->text, st.st_size, 0);
    b->len = r > 0 ? (size_t)r : 0;
    b->text[b->len] = 0;
    return fd;
}

static void ini_close(int fd, buf_t *b)
{
    free(b->text);
    if (fd >= 0) close(fd);
}

/* one line of the file: [start, end) without the line break, next = start of the next line */
static const char *line_end(const char *s, const char **next)
{
    const char *e = strchr(s, '\n');
    if (!e) e = s + strlen(s);
    *next = *e ? e + 1 : e;
    if (e > s && e[-1] == '\r') e--;
    return e;
}

static void trim(const char **s, const char **e)
{
    while (*s < *e && isspace((unsigned char)**s)) (*s)++;
    while (*e > *s && isspace((unsigned char)(*e)[-1])) (*e)--;
}

/* name of a "[section]" line, or NULL */
static int is_section(const char *s, const char *e, const char **ns, const char **ne)
{
    trim(&s, &e);
    if (s >= e || *s != '[') return 0;
    const char *c = memchr(s, ']', e - s);
    *ns = s + 1;
    *ne = c ? c : e;
    trim(ns, ne);
    return 1;
}

/* key of a "key=value" line */
static int is_key(const char *s, const char *e, const char **ks, const char **ke, const char **vs)
{
    const char *eq = memchr(s, '=', e - s);
    if (!eq) return 0;
    *ks = s;
    *ke = eq;
    trim(ks, ke);
    *vs = eq + 1;
    return *ke > *ks;
}

static int same(const char *s, const char *e, const char *name)
{
    size_t n = strlen(name);
    const char *ns = name, *ne = name + n;
    trim(&ns, &ne);
    return (size_t)(e - s) == (size_t)(ne - ns) && strncasecmp(s, ns, e - s) == 0;
}

/* offsets of a section: body from after its header line to the next header */
static int find_section(const char *t, const char *sect, const char **hdr, const char **body, const char **end)
{
    const char *s = t, *next, *ns, *ne;
    *hdr = NULL;
    while (*s) {
        const char *e = line_end(s, &next);
        if (is_section(s, e, &ns, &ne)) {
            if (*hdr) { *end = s; return 1; }
            if (same(ns, ne, sect)) { *hdr = s; *body = next; }
        }
        s = next;
    }
    *end = s;
    return *hdr != NULL;
}

/* characters of a UTF-8 byte run, as the caller's string counts them */
static int chars(const char *s, int n)
{
    int c = 0;
    for (int i = 0; i < n; i++)
        if (((unsigned char)s[i] & 0xC0) != 0x80) c++;
    return c;
}

/* copies at most size-1 bytes, not cutting a character */
static int put(char *dst, int size, const char *s, int n)
{
    if (size <= 0) return 0;
    if (n > size - 1) {
        n = size - 1;
        while (n > 0 && ((unsigned char)s[n] & 0xC0) == 0x80) n--;
    }
    memcpy(dst, s, n);
    dst[n] = 0;
    return n;
}

/* a list of names, each followed by a NUL, the list by a second NUL */
static int put_list(char *dst, int size, const char **names, const char **ends, int count)
{
    int pos = 0, cpos = 0;
    if (size < 2) return 0;
    for (int i = 0; i < count; i++) {
        int n = ends[i] - names[i];
        if (pos + n + 2 > size) {
            pos += put(dst + pos, size - 1 - pos, names[i], n);
            cpos += chars(names[i], n);
            dst[pos + 1] = 0;
            return size - 2;
        }
        memcpy(dst + pos, names[i], n);
        dst[pos + n] = 0;
        pos += n + 1;
        cpos += chars(names[i], n) + 1;
    }
    dst[pos] = 0;
    return cpos;
}

EXPORT int GetPrivateProfileStringA(const char *sect, const char *key, const char *dflt, char *ret, int size, const char *file)
{
    buf_t b;
    const char *names[1024], *ends[1024];
    int count = 0, n;
    int fd = ini_open(file, LOCK_SH, 0, &b);
    const char *t = b.text ? b.text : "", *hdr, *body, *end, *s, *next, *ks, *ke, *vs;

    if (sect == NULL) {
        for (s = t; *s && count < 1024; s = next) {
            const char *e = line_end(s, &next);
            if (is_section(s, e, &names[count], &ends[count])) count++;
        }
        n = put_list(ret, size, names, ends, count);
        ini_close(fd, &b);
        return n;
    }
    if (find_section(t, sect, &hdr, &body, &end)) {
        for (s = body; s < end; s = next) {
            const char *e = line_end(s, &next);
            if (!is_key(s, e, &ks, &ke, &vs)) continue;
            if (key == NULL) {
                if (count < 1024) { names[count] = ks; ends[count++] = ke; }
                continue;
            }
            if (!same(ks, ke, key)) continue;
            trim(&vs, &e);
            if (e - vs >= 2 && (*vs == '"' || *vs == '\'') && e[-1] == *vs) { vs++; e--; }
            n = put(ret, size, vs, e - vs);
            ini_close(fd, &b);
            return chars(ret, n);
        }
    }
    if (key == NULL) {
        n = put_list(ret, size, names, ends, count);
    } else {
        const char *ds = dflt ? dflt : "", *de = ds + strlen(ds);
        while (de > ds && de[-1] == ' ') de--;
        n = chars(ret, put(ret, size, ds, de - ds));
    }
    ini_close(fd, &b);
    return n;
}

/* key NULL deletes the section, value NULL the key */
EXPORT int WritePrivateProfileStringA(const char *sect, const char *key, const char *value, const char *file)
{
    buf_t b;
    if (sect == NULL || file == NULL) return 1;
    int fd = ini_open(file, LOCK_EX, key && value, &b);
    if (fd < 0) return key && value ? 0 : 1;
    const char *t = b.text, *hdr, *body, *end, *s, *next, *ks, *ke, *vs;
    const char *nl = strstr(t, "\r\n") || b.len == 0 ? "\r\n" : "\n";
    size_t cut_from = b.len, cut_to = b.len;
    char *add = NULL;

    if (find_section(t, sect, &hdr, &body, &end)) {
        if (key == NULL) {
            cut_from = hdr - t;
            cut_to = end - t;
        } else {
            const char *after_last = body;
            int found = 0;
            for (s = body; s < end; s = next) {
                const char *e = line_end(s, &next);
                if (is_key(s, e, &ks, &ke, &vs) && same(ks, ke, key)) {
                    cut_from = s - t;
                    cut_to = next - t;
                    if (value && asprintf(&add, "%.*s=%s%s", (int)(ke - ks), ks, value, nl) < 0) add = NULL;
                    found = 1;
                    break;
                }
                const char *ls = s;
                trim(&ls, &e);
                if (ls < e) after_last = next;
            }
            if (!found && value) {
                cut_from = cut_to = after_last - t;
                const char *lnl = (after_last > t && after_last[-1] != '\n') ? nl : "";
                if (asprintf(&add, "%s%s=%s%s", lnl, key, value, nl) < 0) add = NULL;
            }
        }
    } else if (key && value) {
        const char *lnl = (b.len > 0 && t[b.len - 1] != '\n') ? nl : "";
        if (asprintf(&add, "%s[%s]%s%s=%s%s", lnl, sect, nl, key, value, nl) < 0) add = NULL;
    }
    if (cut_from != cut_to || add) {
        size_t alen = add ? strlen(add) : 0;
        size_t nlen = cut_from + alen + (b.len - cut_to);
        char *out = malloc(nlen + 1);
        memcpy(out, t, cut_from);
        if (add) memcpy(out + cut_from, add, alen);
        memcpy(out + cut_from + alen, t + cut_to, b.len - cut_to);
        ssize_t w = pwrite(fd, out, nlen, 0);
        if (ftruncate(fd, nlen) != 0 || w != (ssize_t)nlen) { free(out); free(add); ini_close(fd, &b); return 0; }
        free(out);
    }
    free(add);
    ini_close(fd, &b);
    return 1;
}

/* ---------------------------------------------------------------- global atoms */

#define ATOM_MAX 4096
#define ATOM_BASE 0xC000
typedef struct { uint32_t refs; char name[256]; } atom_t;
typedef struct { int fd; atom_t *a; } table_t;

/* the table, mapped and locked for one call */
static int atom_open(table_t *t)
{
    char path[256];
    struct stat st;
    size_t size = ATOM_MAX * sizeof(atom_t);
    snprintf(path, sizeof path, "%s/els5-atoms-%u", stat("/dev/shm", &st) == 0 ? "/dev/shm" : "/tmp", (unsigned)getuid());
    t->fd = open(path, O_RDWR | O_CREAT, 0600);
    if (t->fd < 0) return 0;
    flock(t->fd, LOCK_EX);
    if (fstat(t->fd, &st) != 0 || ((size_t)st.st_size < size && ftruncate(t->fd, size) != 0) ||
        (t->a = mmap(NULL, size, PROT_READ | PROT_WRITE, MAP_SHARED, t->fd, 0)) == MAP_FAILED) {
        close(t->fd);
        return 0;
    }
    return 1;
}

static void atom_close(table_t *t)
{
    munmap(t->a, ATOM_MAX * sizeof(atom_t));
    close(t->fd);
}

/* slot of the name (case-insensitive), or -1; *free_slot gets the first unused one */
static int atom_find(table_t *t, const char *name, int *free_slot)
{
    *free_slot = -1;
    for (int i = 0; i < ATOM_MAX; i++) {
        if (t->a[i].refs == 0) { if (*free_slot < 0) *free_slot = i; continue; }
        if (strcasecmp(t->a[i].name, name) == 0) return i;
    }
    return -1;
}

/* "#123" is the integer atom 123 */
static int int_atom(const char *s)
{
    if (!s || s[0] != '#') return -1;
    int v = atoi(s + 1);
    return v > 0 && v < ATOM_BASE ? v : 0;
}

/* a new name gets a slot with one reference, a known one another reference */
EXPORT unsigned short GlobalAddAtomA(const char *name)
{
    table_t t;
    int v = int_atom(name), fr, i;
    if (v >= 0) return v;
    if (!name || !*name || strlen(name) > 255 || !atom_open(&t)) return 0;
    if ((i = atom_find(&t, name, &fr)) >= 0) {
        t.a[i].refs++;
    } else if ((i = fr) >= 0) {
        strcpy(t.a[i].name, name);
        t.a[i].refs = 1;
    }
    atom_close(&t);
    return i >= 0 ? ATOM_BASE + i : 0;
}

EXPORT unsigned short GlobalFindAtomA(const char *name)
{
    table_t t;
    int v = int_atom(name), fr, i;
    if (v >= 0) return v;
    if (!name || !*name || !atom_open(&t)) return 0;
    i = atom_find(&t, name, &fr);
    atom_close(&t);
    return i >= 0 ? ATOM_BASE + i : 0;
}

/* 0 when a reference was dropped, the atom itself when it was not there */
EXPORT unsigned short GlobalDeleteAtom(int atom)
{
    table_t t;
    int i = (atom & 0xFFFF) - ATOM_BASE, ok;
    if (i < 0) return 0;
    if (i >= ATOM_MAX || !atom_open(&t)) return atom & 0xFFFF;
    if ((ok = t.a[i].refs > 0) && --t.a[i].refs == 0) memset(&t.a[i], 0, sizeof(atom_t));
    atom_close(&t);
    return ok ? 0 : atom & 0xFFFF;
}

/* ---------------------------------------------------------------- system */

EXPORT uint32_t GetTickCount(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return (uint32_t)(ts.tv_sec * 1000ULL + ts.tv_nsec / 1000000);
}

EXPORT void Sleep(int ms)
{
    struct timespec ts = { (unsigned)ms / 1000, ((unsigned)ms % 1000) * 1000000L };
    while (nanosleep(&ts, &ts) != 0 && errno == EINTR) {}
}

/* size in: buffer size; out: length without NUL (computer name) or with it (user name) */
static int name_out(const char *name, char *buf, int *size, int with_nul)
{
    int n = strlen(name);
    if (*size < n + 1) { *size = n + 1; return 0; }
    memcpy(buf, name, n + 1);
    *size = n + with_nul;
    return 1;
}

EXPORT int GetComputerNameA(char *buf, int *size)
{
    char h[256] = "";
    gethostname(h, sizeof h - 1);
    h[strcspn(h, ".")] = 0;
    return name_out(h, buf, size, 0);
}

EXPORT int GetUserNameA(char *buf, int *size)
{
    struct passwd *pw = getpwuid(geteuid());
    const char *u = pw ? pw->pw_name : getenv("USER");
    return name_out(u ? u : "", buf, size, 1);
}

/* FORMAT_MESSAGE_FROM_SYSTEM: the text of an error code */
EXPORT int FormatMessageA(int flags, void *source, int id, int lang, char *buf, int size, void *args)
{
    char msg[256];
    (void)flags; (void)source; (void)lang; (void)args;
    switch (id) {
    case 0: strcpy(msg, "The operation completed successfully."); break;
    case 2: strcpy(msg, "The system cannot find the file specified."); break;
    case 5: strcpy(msg, "Access is denied."); break;
    case 1060: strcpy(msg, "The specified service does not exist as an installed service."); break;
    case 1063: strcpy(msg, "The service process could not connect to the service controller."); break;
    default: snprintf(msg, sizeof msg, "%s", id > 0 && id < 134 ? strerror(id) : "Unknown error."); break;
    }
    strcat(msg, "\r\n");
    return chars(buf, put(buf, size, msg, strlen(msg)));
}

EXPORT void RtlMoveMemory(void *dst, const void *src, unsigned int len)
{
    memmove(dst, src, len);
}

EXPORT int VarPtr(int *p)
{
    return (int)(intptr_t)p;
}

/* DRIVE_FIXED for a folder that is there, else DRIVE_NO_ROOT_DIR */
EXPORT int GetDriveTypeA(const char *root)
{
    char path[4096];
    struct stat st;
    resolve_path(root, path, sizeof path);
    return stat(path[0] ? path : "/", &st) == 0 && S_ISDIR(st.st_mode) ? 3 : 1;
}

/* ---------------------------------------------------------------- device CRC */

/* CRC-16, reflected polynomial 0x8408, one byte into the running value */
EXPORT short M16C_crc16(int input, int crc)
{
    uint16_t c = crc & 0xFFFF;
    for (int i = 0; i < 8; i++) {
        uint16_t flip = ((c ^ input) & 1) ? 0x8408 : 0;
        c = (c >> 1) ^ flip;
        input >>= 1;
    }
    return (short)c;
}

EXPORT short CRC16_DataOnTransponder(const uint8_t *data, int len)
{
    short c = 0;
    for (int i = 0; i < len; i++) c = M16C_crc16(data[i], c);
    return c;
}

/* ---------------------------------------------------------------- DIALOGS packets
 * 0-4 destination type+serial (the peer of routing info 0-4), 5-9 source type+serial (the 5 bytes
 * the caller names itself by), 10 packet type, 11 timeout, 12 data length, 13.. data (command,
 * length, payload; packet 4 pads it with zeros to whole 16-byte blocks, so an 0xDF dialog of 34 bytes
 * makes the 87 bytes that 030 and 005 expect), then the nonce: time 8 bytes, counter 4, subcounter 4
 * (packet 4: and 8 zero bytes), all low byte first, and the CRC-16 over all of it, low byte first. */

static void put_le(uint8_t *p, uint64_t v, int n)
{
    for (int i = 0; i < n; i++) p[i] = (uint8_t)(v >> (8 * i));
}

static int pack(uint8_t *out, int size, const uint8_t *route, int64_t time, int cnt, int sub, int timeout,
                int type, const uint8_t *data, int len, const uint8_t *self, int nonce)
{
    int area = nonce == 24 ? (len + 15) / 16 * 16 : len;
    int total = 13 + area + nonce + 2;
    if (len < 0 || len > 255 || total > size) return -1;
    memset(out, 0, total);
    memcpy(out, route, 5);
    memcpy(out + 5, self, 5);
    out[10] = type;
    out[11] = timeout;
    out[12] = len;
    memcpy(out + 13, data, len);
    put_le(out + 13 + area, (uint64_t)time, 8);
    put_le(out + 21 + area, (uint32_t)cnt, 4);
    if (nonce == 24) put_le(out + 25 + area, (uint32_t)sub, 4);
    short c = CRC16_DataOnTransponder(out, total - 2);
    put_le(out + total - 2, (uint16_t)c, 2);
    return total;
}

/* data length, -1 for a broken packet, -2 when the output is too small; nonce_out gets the nonce */
static int unpack(uint8_t *out, int size, const uint8_t *pkt, int plen, int nonce, int *timeout, uint8_t *nonce_out,
                  const uint8_t *route)
{
    if (plen < 15 || (uint16_t)CRC16_DataOnTransponder(pkt, plen) != 0) return -1;
    int len = pkt[12], area = nonce == 24 ? (len + 15) / 16 * 16 : len;
    /* packet 4 as the IP devices send it to 030: the data unpadded, then for an encrypted one
       (routing info byte 43) the nonce and 14 zero bytes, else 2 zero bytes: an event of 30
       bytes makes 83 or 47; packet 3 as a PRO lock broadcasts it over the air (002's STKCOM_4:
       80 bytes for its 63) has that plain form too */
    int enc = route && route[43];
    if (13 + area + nonce + 2 != plen) {
        if (13 + len + (enc ? 40 : 4) != plen) return -1;
        area = len, nonce = enc ? 24 : 0;
    }
    if (len > size) return -2;
    memcpy(out, pkt + 13, len);
    if (timeout) *timeout = pkt[11];
    if (nonce_out && nonce) memcpy(nonce_out, pkt + 13 + area, 16 < nonce ? 16 : nonce);
    return len;
}

EXPORT int DIALOGS_packPacket4(uint8_t *buf, int size, const uint8_t *route, int64_t time, int cnt, int sub,
                               int timeout, int type, const uint8_t *data, int len, const uint8_t *self)
{
    return pack(buf, size, route, time, cnt, sub, timeout & 0xFF, type & 0xFF, data, len, self, 24);
}

EXPORT int DIALOGS_unpackPacket4(uint8_t *out, int size, const uint8_t *pkt, int plen, const uint8_t *route,
                                 int64_t now, int *timeout, const uint8_t *self, uint8_t *nonce)
{
    (void)now; (void)self;
    return unpack(out, size, pkt, plen, 24, timeout, nonce, route);
}

EXPORT int DIALOGS_packPacket3(uint8_t *buf, int size, const uint8_t *route, int64_t time, int cnt, int timeout,
                               int type, const uint8_t *data, int len, const uint8_t *self)
{
    return pack(buf, size, route, time, cnt, 0, timeout & 0xFF, type & 0xFF, data, len, self, 12);
}

EXPORT int DIALOGS_unpackPacket3(uint8_t *out, int size, const uint8_t *pkt, int plen, const uint8_t *route,
                                 int64_t now, int cnt, const uint8_t *self)
{
    (void)route; (void)now; (void)cnt; (void)self;
    return unpack(out, size, pkt, plen, 12, NULL, NULL, NULL);
}

/* ---------------------------------------------------------------- service manager: none */

#define ERROR_SERVICE_DOES_NOT_EXIST 1060
#define ERROR_FAILED_SERVICE_CONTROLLER_CONNECT 1063

static int no_service(int *err) { if (err) *err = ERROR_SERVICE_DOES_NOT_EXIST; return 0; }
EXPORT int FindInstalledService(const char *n, int *err) { (void)n; return no_service(err); }
EXPORT int StartInstalledService(const char *n, int *err) { (void)n; return no_service(err); }
EXPORT int UnInstallService(const char *n, int *err) { (void)n; return no_service(err); }
EXPORT int InstallService(const char *n, const char *d, const char *f, const char *dep, int *err)
{
    (void)n; (void)d; (void)f; (void)dep;
    if (err) *err = 5;
    return 0;
}
/* a process that the service manager did not start cannot run as a service */
EXPORT int RunTheService(int form, const char *n, int *err)
{
    (void)form; (void)n;
    if (err) *err = ERROR_FAILED_SERVICE_CONTROLLER_CONNECT;
    return 0;
}
EXPORT int CurrentServiceState(void) { return 1; /* SERVICE_STOPPED */ }

/* ---------------------------------------------------------------- registry: no keys */

EXPORT int RegOpenKeyExA(int root, const char *sub, int opt, int sam, int *key) { (void)root; (void)sub; (void)opt; (void)sam; if (key) *key = 0; return 2; }
EXPORT int RegQueryValueExA(int key, const char *name, int res, int *type, char *data, int *size) { (void)key; (void)name; (void)res; (void)type; (void)data; (void)size; return 2; }
EXPORT int RegCloseKey(int key) { (void)key; return 0; }

/* ---------------------------------------------------------------- network browse: nothing */

EXPORT int WNet_OpenEnum(int scope, int type, int usage, void *res, int *h) { (void)scope; (void)type; (void)usage; (void)res; if (h) *h = 0; return 1222; /* ERROR_NO_NETWORK */ }
EXPORT int WNet_EnumResource(int h, int *count, void *buf, int *bsize, void *res, char *remote, int rsize, char *comment, int csize)
{
    (void)h; (void)buf; (void)bsize; (void)res; (void)remote; (void)rsize; (void)comment; (void)csize;
    if (count) *count = 0;
    return 259; /* ERROR_NO_MORE_ITEMS */
}
EXPORT int WNet_CloseEnum(int h) { (void)h; return 0; }

/* ---------------------------------------------------------------- desktop: no windows */

typedef struct { int x, y; } point_t;

EXPORT int FindWindowA(const char *cls, const char *name) { (void)cls; (void)name; return 0; }
EXPORT int EnumWindows(void *proc, intptr_t lparam) { (void)proc; (void)lparam; return 1; }
EXPORT int GetWindowTextA(int hwnd, char *buf, int size) { (void)hwnd; if (buf && size > 0) buf[0] = 0; return 0; }
EXPORT int GetWindowTextLengthA(int hwnd) { (void)hwnd; return 0; }
EXPORT int IsIconic(int hwnd) { (void)hwnd; return 0; }
EXPORT int ShowWindow(int hwnd, int cmd) { (void)hwnd; (void)cmd; return 0; }
EXPORT int SetForegroundWindow(intptr_t hwnd) { (void)hwnd; return 0; }
EXPORT int SetWindowPos(int hwnd, int after, int x, int y, int cx, int cy, int flags) { (void)hwnd; (void)after; (void)x; (void)y; (void)cx; (void)cy; (void)flags; return 0; }
EXPORT int GetForegroundWindow(void) { return 0; }
EXPORT int WindowFromPoint(int x, int y) { (void)x; (void)y; return 0; }
EXPORT int GetAncestor(int hwnd, int flags) { (void)hwnd; (void)flags; return 0; }
EXPORT int GetWindowPlacement(int hwnd, void *wp) { (void)hwnd; (void)wp; return 0; }
EXPORT int GetCursorPos(point_t *p) { if (p) p->x = p->y = 0; return 1; }
EXPORT short GetAsyncKeyState(int key) { (void)key; return 0; }
EXPORT intptr_t SendMessageA(intptr_t hwnd, int msg, intptr_t wp, intptr_t lp) { (void)hwnd; (void)msg; (void)wp; (void)lp; return 0; }
EXPORT int GetScrollInfo(intptr_t hwnd, int bar, void *si) { (void)hwnd; (void)bar; (void)si; return 0; }
EXPORT intptr_t GetWindowLongPtr(intptr_t hwnd, int idx) { (void)hwnd; (void)idx; return 0; }
EXPORT intptr_t SetWindowLongPtr(intptr_t hwnd, int idx, intptr_t v) { (void)hwnd; (void)idx; (void)v; return 0; }
EXPORT intptr_t GetWindowLong(intptr_t hwnd, int idx) { (void)hwnd; (void)idx; return 0; }
EXPORT intptr_t SetWindowLong(intptr_t hwnd, int idx, int v) { (void)hwnd; (void)idx; (void)v; return 0; }
/* SPI_GETSCREENSAVERRUNNING and the like: off */
EXPORT int SystemParametersInfoA(int action, int param, int *value, int ini) { (void)action; (void)param; (void)ini; if (value) *value = 0; return 1; }
/* a message box with no desktop to show it on: the text goes to stderr, the answer is OK */
EXPORT int MessageBoxA(int hwnd, const char *text, const char *caption, int type)
{
    (void)hwnd; (void)type;
    fprintf(stderr, "%s: %s\n", caption ? caption : "", text ? text : "");
    return 1;
}
/* the taskbar is there when an X display is */
EXPORT int SHAppBarMessage(int msg, void *data) { (void)msg; (void)data; return getenv("DISPLAY") ? 1 : 0; }

/* ---------------------------------------------------------------- icons */

EXPORT int DestroyIcon(intptr_t icon)
{
    static int (*dispose)(intptr_t);
    void *gdiplus;
    if (!dispose && (gdiplus = dlopen("libgdiplus.so.0", RTLD_LAZY | RTLD_NOLOAD)) != NULL)
        dispose = (int (*)(intptr_t))dlsym(gdiplus, "GdipDisposeImage");
    return icon && dispose && dispose(icon) == 0;
}
