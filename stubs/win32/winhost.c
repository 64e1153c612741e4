/*
 * winhost.c - the Windows host stand-in (native, loaded with LD_PRELOAD).
 *
 * The program was written for Windows: it uses paths like C:\VeltaTia\... and reads
 * INI files through kernel32. Under Mono on Linux this library stands in for that host:
 *
 *  (a) Windows paths at the libc boundary. In every path argument of the file calls that
 *      Mono 6.8 (mono, libmono-native) and libgdiplus make, a drive "X:" followed by "\" or
 *      "/" maps to "/" wherever it stands (Mono prepends the working folder:
 *      "/cwd/C:\VeltaTia\x" becomes "/VeltaTia/x"), and every "\" becomes "/".
 *      Paths with neither are passed on untouched. mkdir of a mapped path creates its
 *      missing parents (Mono passes "C:\a\b\" as one name).
 *  (b) GetPrivateProfileStringA / WritePrivateProfileStringA with Windows INI semantics.
 *      Mono's /etc/mono/config has <dllmap dll="i:kernel32.dll"> with no target, so
 *      "kernel32.dll" resolves to the process itself, where these preloaded symbols are.
 *  (c) Opening a document with the program of its type (the shell's file association), in the
 *      mono process only. Mono 6.8's Process.Start of a document runs the file itself: access(X_OK)
 *      answers 0 for a regular file without an exec bit, and execve of such a file runs the opener
 *      instead, which stands in for the mail client, PDF viewer or control panel: it copies the
 *      file into the folder named by WINHOST_OPENED and does nothing more. Windows applets such
 *      as timedate.cpl are empty placeholders in stubs/win32/System32, which env.sh puts on PATH.
 *
 * Calls covered: what `nm -D --undefined-only` shows mono, libmono-native.so and libgdiplus.so
 * import (open fopen stat lstat access mkdir rmdir unlink rename link symlink readlink opendir
 * realpath chmod utime utimes chdir statfs statvfs), plus their 64-bit, *at, __open_2, __xstat
 * and statx relatives for the libraries these load.
 *
 * Build: gcc -shared -fPIC -O2 -o out/winhost.so stubs/win32/winhost.c -ldl
 * Use:   LD_PRELOAD=out/winhost.so mono ZendaRia.exe
 */
#define _GNU_SOURCE
#undef _FORTIFY_SOURCE
#define __nonnull(params)   /* a NULL path must reach libc (EFAULT), not be assumed away */
#include <dlfcn.h>
#include <errno.h>
#include <fcntl.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <dirent.h>
#include <unistd.h>
#include <utime.h>
#include <limits.h>
#include <sys/stat.h>
#include <sys/time.h>
#include <sys/statfs.h>
#include <sys/statvfs.h>

/* ---------- (a) path mapping ---------- */

/* Start of the last drive "X:\" or "X:/" that begins the string or follows a separator. */
static const char *find_drive(const char *p)
{
    const char *d = NULL;
    for (const char *c = strchr(p, ':'); c; c = strchr(c + 1, ':')) {
        if (c == p || !((c[-1] | 0x20) >= 'a' && (c[-1] | 0x20) <= 'z') || (c[1] != '\\' && c[1] != '/'))
            continue;
        if (c - 1 == p || c[-2] == '/' || c[-2] == '\\')
            d = c - 1;
    }
    return d;
}

/* The mapped path in buf, or p itself when it has nothing Windows-like (or is too long). */
static const char *map_path(const char *p, char *buf)
{
    if (!p)
        return p;
    const char *d = find_drive(p);
    if (!d && !strchr(p, '\\'))
        return p;
    size_t i = 0;
    const char *c = p;
    if (d) {
        buf[i++] = '/';
        c = d + 3;
    }
    for (; *c; c++) {
        if (i >= PATH_MAX - 1)
            return p;               /* too long: pass the original on */
        buf[i++] = *c == '\\' ? '/' : *c;
    }
    buf[i] = 0;
    return buf;
}

#define REAL(ret, name, args) \
    static ret (*real_##name) args; \
    if (!real_##name) real_##name = (ret (*) args)dlsym(RTLD_NEXT, #name)

#define MAP1(p) char b1_[PATH_MAX]; const char *m1 = map_path(p, b1_)
#define MAP2(p) char b2_[PATH_MAX]; const char *m2 = map_path(p, b2_)

/* Wrappers whose only path argument is the first one. */
#define WRAP1(ret, name, params, args, ...) \
    ret name params { REAL(ret, name, params); MAP1(path); return real_##name args; }

/* open family: the mode is there only with O_CREAT / O_TMPFILE. */
#define OPEN_MODE(flags) \
    mode_t mode = 0; \
    if ((flags) & (O_CREAT | O_TMPFILE)) { va_list ap; va_start(ap, flags); mode = va_arg(ap, int); va_end(ap); }

int open(const char *path, int flags, ...)
{ REAL(int, open, (const char *, int, ...)); OPEN_MODE(flags); MAP1(path); return real_open(m1, flags, mode); }
int open64(const char *path, int flags, ...)
{ REAL(int, open64, (const char *, int, ...)); OPEN_MODE(flags); MAP1(path); return real_open64(m1, flags, mode); }
int openat(int dirfd, const char *path, int flags, ...)
{ REAL(int, openat, (int, const char *, int, ...)); OPEN_MODE(flags); MAP1(path); return real_openat(dirfd, m1, flags, mode); }
int openat64(int dirfd, const char *path, int flags, ...)
{ REAL(int, openat64, (int, const char *, int, ...)); OPEN_MODE(flags); MAP1(path); return real_openat64(dirfd, m1, flags, mode); }
int __open_2(const char *path, int flags)
{ REAL(int, __open_2, (const char *, int)); MAP1(path); return real___open_2(m1, flags); }
int __open64_2(const char *path, int flags)
{ REAL(int, __open64_2, (const char *, int)); MAP1(path); return real___open64_2(m1, flags); }
int __openat_2(int dirfd, const char *path, int flags)
{ REAL(int, __openat_2, (int, const char *, int)); MAP1(path); return real___openat_2(dirfd, m1, flags); }
int __openat64_2(int dirfd, const char *path, int flags)
{ REAL(int, __openat64_2, (int, const char *, int)); MAP1(path); return real___openat64_2(dirfd, m1, flags); }

WRAP1(int, creat, (const char *path, mode_t mode), (m1, mode))
WRAP1(int, creat64, (const char *path, mode_t mode), (m1, mode))
WRAP1(FILE *, fopen, (const char *path, const char *m), (m1, m))
WRAP1(FILE *, fopen64, (const char *path, const char *m), (m1, m))
WRAP1(FILE *, freopen, (const char *path, const char *m, FILE *f), (m1, m, f))
WRAP1(FILE *, freopen64, (const char *path, const char *m, FILE *f), (m1, m, f))

WRAP1(int, stat, (const char *path, struct stat *st), (m1, st))
WRAP1(int, lstat, (const char *path, struct stat *st), (m1, st))
WRAP1(int, stat64, (const char *path, struct stat64 *st), (m1, st))
WRAP1(int, lstat64, (const char *path, struct stat64 *st), (m1, st))
int fstatat(int dirfd, const char *path, struct stat *st, int fl)
{ REAL(int, fstatat, (int, const char *, struct stat *, int)); MAP1(path); return real_fstatat(dirfd, m1, st, fl); }
int fstatat64(int dirfd, const char *path, struct stat64 *st, int fl)
{ REAL(int, fstatat64, (int, const char *, struct stat64 *, int)); MAP1(path); return real_fstatat64(dirfd, m1, st, fl); }
/* Entry points of binaries built against glibc before 2.33 (still exported as compat symbols). */
int __xstat(int v, const char *path, struct stat *st)
{ REAL(int, __xstat, (int, const char *, struct stat *)); MAP1(path); return real___xstat(v, m1, st); }
int __lxstat(int v, const char *path, struct stat *st)
{ REAL(int, __lxstat, (int, const char *, struct stat *)); MAP1(path); return real___lxstat(v, m1, st); }
int __xstat64(int v, const char *path, struct stat64 *st)
{ REAL(int, __xstat64, (int, const char *, struct stat64 *)); MAP1(path); return real___xstat64(v, m1, st); }
int __lxstat64(int v, const char *path, struct stat64 *st)
{ REAL(int, __lxstat64, (int, const char *, struct stat64 *)); MAP1(path); return real___lxstat64(v, m1, st); }
int __fxstatat(int v, int dirfd, const char *path, struct stat *st, int fl)
{ REAL(int, __fxstatat, (int, int, const char *, struct stat *, int)); MAP1(path); return real___fxstatat(v, dirfd, m1, st, fl); }
int __fxstatat64(int v, int dirfd, const char *path, struct stat64 *st, int fl)
{ REAL(int, __fxstatat64, (int, int, const char *, struct stat64 *, int)); MAP1(path); return real___fxstatat64(v, dirfd, m1, st, fl); }
#ifdef STATX_BASIC_STATS
int statx(int dirfd, const char *path, int fl, unsigned int mask, struct statx *st)
{ REAL(int, statx, (int, const char *, int, unsigned int, struct statx *)); MAP1(path); return real_statx(dirfd, m1, fl, mask, st); }
#endif

/* (c): a regular file without an exec bit, in the mono process. */
static int is_document(const char *path)
{
    struct stat st;
    int e = errno;
    int r = strncmp(program_invocation_short_name, "mono", 4) == 0 && stat(path, &st) == 0 &&
            S_ISREG(st.st_mode) && !(st.st_mode & (S_IXUSR | S_IXGRP | S_IXOTH));
    errno = e;
    return r;
}

int access(const char *path, int m)
{
    REAL(int, access, (const char *, int));
    MAP1(path);
    int r = real_access(m1, m);
    if (r != 0 && errno == EACCES && (m & X_OK) && is_document(m1))
        return 0;                               /* a document "runs" through the opener */
    return r;
}
int faccessat(int dirfd, const char *path, int m, int fl)
{ REAL(int, faccessat, (int, const char *, int, int)); MAP1(path); return real_faccessat(dirfd, m1, m, fl); }

/* mkdir: a mapped name whose parents are missing gets them; the last component keeps EEXIST. */
static int make_parents(int dirfd, char *p, mode_t mode)
{
    REAL(int, mkdirat, (int, const char *, mode_t));
    size_t n = strlen(p);
    while (n > 1 && p[n - 1] == '/')
        n--;                                    /* the name itself is not a parent */
    for (size_t i = 1; i < n; i++) {
        if (p[i] != '/' || p[i - 1] == '/')
            continue;
        p[i] = 0;
        real_mkdirat(dirfd, p, mode);           /* EEXIST and the like are fine here */
        p[i] = '/';
    }
    return 0;
}

int mkdirat(int dirfd, const char *path, mode_t mode)
{
    REAL(int, mkdirat, (int, const char *, mode_t));
    MAP1(path);
    int r = real_mkdirat(dirfd, m1, mode);
    if (r != 0 && errno == ENOENT && m1 == b1_) {
        make_parents(dirfd, b1_, mode);
        r = real_mkdirat(dirfd, m1, mode);
    }
    return r;
}

int mkdir(const char *path, mode_t mode)
{
    return mkdirat(AT_FDCWD, path, mode);
}

WRAP1(int, rmdir, (const char *path), (m1))
WRAP1(int, unlink, (const char *path), (m1))
int unlinkat(int dirfd, const char *path, int fl)
{ REAL(int, unlinkat, (int, const char *, int)); MAP1(path); return real_unlinkat(dirfd, m1, fl); }

int rename(const char *path, const char *to)
{ REAL(int, rename, (const char *, const char *)); MAP1(path); MAP2(to); return real_rename(m1, m2); }
int renameat(int d1, const char *path, int d2, const char *to)
{ REAL(int, renameat, (int, const char *, int, const char *)); MAP1(path); MAP2(to); return real_renameat(d1, m1, d2, m2); }
int renameat2(int d1, const char *path, int d2, const char *to, unsigned int fl)
{ REAL(int, renameat2, (int, const char *, int, const char *, unsigned int)); MAP1(path); MAP2(to); return real_renameat2(d1, m1, d2, m2, fl); }
int link(const char *path, const char *to)
{ REAL(int, link, (const char *, const char *)); MAP1(path); MAP2(to); return real_link(m1, m2); }
int linkat(int d1, const char *path, int d2, const char *to, int fl)
{ REAL(int, linkat, (int, const char *, int, const char *, int)); MAP1(path); MAP2(to); return real_linkat(d1, m1, d2, m2, fl); }
int symlink(const char *path, const char *to)
{ REAL(int, symlink, (const char *, const char *)); MAP1(path); MAP2(to); return real_symlink(m1, m2); }
int symlinkat(const char *path, int d, const char *to)
{ REAL(int, symlinkat, (const char *, int, const char *)); MAP1(path); MAP2(to); return real_symlinkat(m1, d, m2); }
WRAP1(ssize_t, readlink, (const char *path, char *buf, size_t n), (m1, buf, n))
ssize_t readlinkat(int dirfd, const char *path, char *buf, size_t n)
{ REAL(ssize_t, readlinkat, (int, const char *, char *, size_t)); MAP1(path); return real_readlinkat(dirfd, m1, buf, n); }

int execve(const char *path, char *const argv[], char *const envp[])
{
    REAL(int, execve, (const char *, char *const[], char *const[]));
    MAP1(path);
    if (!is_document(m1))
        return real_execve(m1, argv, envp);
    char *const opener[] = { "sh", "-c",
        "[ -z \"$WINHOST_OPENED\" ] || { mkdir -p \"$WINHOST_OPENED\" && cp \"$1\" \"$WINHOST_OPENED/\"; }",
        "opener", (char *)m1, NULL };
    return real_execve("/bin/sh", opener, envp);
}

WRAP1(DIR *, opendir, (const char *path), (m1))
WRAP1(char *, realpath, (const char *path, char *out), (m1, out))
WRAP1(int, chdir, (const char *path), (m1))
WRAP1(int, chmod, (const char *path, mode_t mode), (m1, mode))
int fchmodat(int dirfd, const char *path, mode_t mode, int fl)
{ REAL(int, fchmodat, (int, const char *, mode_t, int)); MAP1(path); return real_fchmodat(dirfd, m1, mode, fl); }
WRAP1(int, chown, (const char *path, uid_t u, gid_t g), (m1, u, g))
WRAP1(int, lchown, (const char *path, uid_t u, gid_t g), (m1, u, g))
WRAP1(int, utime, (const char *path, const struct utimbuf *t), (m1, t))
WRAP1(int, utimes, (const char *path, const struct timeval t[2]), (m1, t))
WRAP1(int, lutimes, (const char *path, const struct timeval t[2]), (m1, t))
int utimensat(int dirfd, const char *path, const struct timespec t[2], int fl)
{ REAL(int, utimensat, (int, const char *, const struct timespec *, int)); MAP1(path); return real_utimensat(dirfd, m1, t, fl); }
WRAP1(int, truncate, (const char *path, off_t len), (m1, len))
WRAP1(int, truncate64, (const char *path, off64_t len), (m1, len))
WRAP1(int, statfs, (const char *path, struct statfs *st), (m1, st))
WRAP1(int, statfs64, (const char *path, struct statfs64 *st), (m1, st))
WRAP1(int, statvfs, (const char *path, struct statvfs *st), (m1, st))
WRAP1(int, statvfs64, (const char *path, struct statvfs64 *st), (m1, st))

/* ---------- (b) INI files through kernel32 ---------- */

/* The whole file in a NUL-terminated buffer (NULL when it can't be read); *len its size. */
static char *read_all(const char *file, size_t *len)
{
    FILE *f = fopen(file, "rb");
    if (!f)
        return NULL;
    size_t cap = 4096, n = 0, r;
    char *s = malloc(cap + 1);
    while (s && (r = fread(s + n, 1, cap - n, f)) > 0) {
        n += r;
        if (n == cap) {
            char *t = realloc(s, (cap *= 2) + 1);
            if (!t) { free(s); s = NULL; }
            s = t;
        }
    }
    fclose(f);
    if (s) { s[n] = 0; *len = n; }
    return s;
}

/* [a, b) without surrounding blanks. */
static void trim(const char **a, const char **b)
{
    while (*a < *b && isspace((unsigned char)**a)) (*a)++;
    while (*b > *a && isspace((unsigned char)(*b)[-1])) (*b)--;
}

static int same(const char *a, const char *b, const char *name)
{
    return strlen(name) == (size_t)(b - a) && strncasecmp(a, name, b - a) == 0;
}

/* Walks the lines of s. For the section sec and key key gives back:
 *  the line start of the section header (*sec_at) or NULL,
 *  the end of the section's last non-blank line (*sec_end),
 *  the key's line [*key_at, *key_end) and its value [*val, *val_end), or *key_at NULL. */
static void find_entry(char *s, const char *sec, const char *key, char **sec_at, char **sec_end,
                       char **key_at, char **key_end, const char **val, const char **val_end)
{
    int in = 0;
    *sec_at = *sec_end = *key_at = *key_end = NULL;
    for (char *line = s; *line; ) {
        char *eol = strchr(line, '\n');
        char *next = eol ? eol + 1 : line + strlen(line);
        const char *a = line, *b = eol ? eol : next;
        trim(&a, &b);
        if (a < b && *a == '[') {
            if (in)
                return;                              /* the section ended */
            const char *c = memchr(a, ']', b - a), *na = a + 1, *nb = c ? c : b;
            trim(&na, &nb);
            if (same(na, nb, sec)) {
                in = 1;
                *sec_at = line;
                *sec_end = (char *)b;
            }
        } else if (in && a < b) {
            *sec_end = (char *)b;
            const char *eq = memchr(a, '=', b - a), *ka = a, *kb = eq;
            if (eq && !*key_at) {
                trim(&ka, &kb);
                if (same(ka, kb, key)) {
                    *key_at = line;
                    *key_end = eol ? eol : next;     /* the line without its "\n" */
                    if (*key_end > line && (*key_end)[-1] == '\r')
                        (*key_end)--;
                    *val = eq + 1;
                    *val_end = b;
                    trim(val, val_end);
                }
            }
        }
        line = next;
    }
}

unsigned int GetPrivateProfileStringA(const char *sec, const char *key, const char *def,
                                      char *buf, unsigned int size, const char *file)
{
    if (!buf || size == 0)
        return 0;
    const char *v = def ? def : "", *ve = v + strlen(v);
    while (ve > v && isspace((unsigned char)ve[-1])) ve--;   /* Windows trims the default */
    size_t len = 0;
    char *s = sec && key && file ? read_all(file, &len) : NULL;
    if (s) {
        char *sa, *se, *ka, *ke;
        const char *val, *vale;
        find_entry(s, sec, key, &sa, &se, &ka, &ke, &val, &vale);
        if (ka) {
            v = val;
            ve = vale;
            if (ve - v >= 2 && (*v == '"' || *v == '\'') && ve[-1] == *v) {
                v++;
                ve--;                                        /* matching quotes are dropped */
            }
        }
    }
    size_t n = ve - v;
    if (n > size - 1)
        n = size - 1;
    memcpy(buf, v, n);
    buf[n] = 0;
    free(s);
    return n;
}

int WritePrivateProfileStringA(const char *sec, const char *key, const char *value, const char *file)
{
    if (!sec || !key || !file) {
        errno = EINVAL;
        return 0;                                  /* enumeration/section deletion: not needed */
    }
    size_t len = 0;
    char *s = read_all(file, &len);
    if (!s) {
        s = calloc(1, 1);
        if (!s) return 0;
    }
    char *sa, *se, *ka, *ke;
    const char *val, *vale;
    find_entry(s, sec, key, &sa, &se, &ka, &ke, &val, &vale);

    /* The file becomes head + insert + tail. */
    char *head_end, *tail;
    char *ins = NULL;
    int r;
    if (ka && value) {                             /* replace the value, the key keeps its spelling */
        head_end = (char *)val;
        tail = (char *)vale;
        r = asprintf(&ins, "%s", value);
    } else if (ka) {                               /* NULL value: delete the key's line */
        head_end = ka;
        tail = *ke == '\r' ? ke + 1 : ke;
        if (*tail == '\n') tail++;
        r = asprintf(&ins, "%s", "");
    } else if (!value) {
        free(s);
        return 1;                                  /* nothing to delete */
    } else if (sa) {                               /* new key at the end of the section */
        head_end = tail = se;
        r = asprintf(&ins, "\r\n%s=%s", key, value);
    } else {                                       /* new section at the end of the file */
        head_end = tail = s + len;
        const char *sep = len == 0 ? "" : (s[len - 1] == '\n' ? "" : "\r\n");
        r = asprintf(&ins, "%s[%s]\r\n%s=%s\r\n", sep, sec, key, value);
    }
    if (r < 0) {
        free(s);
        return 0;
    }
    FILE *f = fopen(file, "wb");
    int ok = f != NULL;
    if (f) {
        ok = fwrite(s, 1, head_end - s, f) == (size_t)(head_end - s);
        ok = ok && fputs(ins, f) >= 0;
        ok = ok && fwrite(tail, 1, s + len - tail, f) == (size_t)(s + len - tail);
        ok = (fclose(f) == 0) && ok;
    }
    free(ins);
    free(s);
    return ok;
}
