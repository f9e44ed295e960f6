/*
 * Stand-in for two calls of the Windows kernel32 DLL, which cannot be had off
 * Windows: GetPrivateProfileStringA and WritePrivateProfileStringA (INI files),
 * declared with `Declare ... Lib "kernel32"` / `Lib "kernel32.dll"` in
 * clsTdbGridNet.vb and modCommon.vb. Built into libkernel32.so by
 * TdbGridNet.vbproj (gcc -shared -fPIC) and found there by Mono.
 * Only these two calls; they behave as on Windows for the project's uses:
 * sections and keys match without regard to case, names and values are trimmed
 * of blanks (and a value of matching quotes), a missing file, section or key
 * gives the default, the value is cut to nSize-1 characters plus a NUL and the
 * count copied is returned; a write creates the file, section or key as needed,
 * replaces an existing value and keeps the rest of the file; a NULL key deletes
 * the section and a NULL value the key. '\' in a path is a folder separator.
 * Lines starting with ';' are comments; files are written with "\r\n".
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define BLANK(c) ((c) == ' ' || (c) == '\t' || (c) == '\r')

/* The path with '\' turned into '/'; the caller frees it. */
static char *unix_path(const char *file)
{
    char *p = strdup(file ? file : ""), *c;
    for (c = p; p && *c; c++) if (*c == '\\') *c = '/';
    return p;
}

/* The whole file, NUL-terminated (an empty buffer when it cannot be read). */
static char *read_all(const char *path, size_t *len)
{
    FILE *f = fopen(path, "rb");
    char *buf = NULL;
    long n = 0;
    if (f && fseek(f, 0, SEEK_END) == 0 && (n = ftell(f)) > 0) rewind(f); else n = 0;
    if ((buf = malloc(n + 1)) != NULL) n = f ? (long)fread(buf, 1, n, f) : 0;
    if (f) fclose(f);
    if (buf) buf[n] = 0;
    *len = buf ? (size_t)n : 0;
    return buf;
}

/* Trims blanks around [*s, *e). */
static void trim(const char **s, const char **e)
{
    while (*s < *e && BLANK(**s)) (*s)++;
    while (*e > *s && BLANK((*e)[-1])) (*e)--;
}

static int same(const char *s, const char *e, const char *name)
{
    size_t n = strlen(name);
    return (size_t)(e - s) == n && strncasecmp(s, name, n) == 0;
}

struct hit {
    size_t sec_start, sec_stop;  /* section: header line .. next header (or EOF) */
    size_t ins;                  /* end of the section's last non-blank line */
    size_t key_start, key_stop;  /* key line, its line ending included */
    const char *name, *name_end; /* the key as spelled in the file */
    const char *val, *val_end;   /* trimmed value */
};

/* 0: no section; 1: section but no key (or key NULL); 2: key found. */
static int find(const char *buf, size_t len, const char *app, const char *key, struct hit *h)
{
    const char *p = buf, *end = buf + len;
    int state = 0;
    while (p < end) {
        const char *nl = memchr(p, '\n', end - p);
        const char *le = nl ? nl : end, *next = nl ? nl + 1 : end, *s = p, *e = le;
        trim(&s, &e);
        if (s < e && *s == '[') {
            const char *q = memchr(s, ']', e - s), *ns = s + 1;
            if (state) { h->sec_stop = p - buf; return state; }
            e = q ? q : e;
            trim(&ns, &e);
            if (same(ns, e, app)) { state = 1; h->sec_start = p - buf; h->ins = next - buf; }
        } else if (state == 1 && s < e && *s != ';') {
            const char *eq = memchr(s, '=', e - s), *ks = s, *ke = eq ? eq : e;
            h->ins = next - buf;
            trim(&ks, &ke);
            if (eq && key && same(ks, ke, key)) {
                state = 2; h->key_start = p - buf; h->key_stop = next - buf;
                h->name = ks; h->name_end = ke;
                h->val = eq + 1; h->val_end = e;
                trim(&h->val, &h->val_end);
            }
        }
        p = next;
    }
    h->sec_stop = len;
    return state;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                             char *ret, int size, const char *file)
{
    char *path = unix_path(file), *buf = NULL;
    size_t len = 0, n;
    struct hit h;
    const char *v = def ? def : "", *ve = v + strlen(v);
    if (!ret || size <= 0) { free(path); return 0; }
    while (ve > v && (ve[-1] == ' ' || ve[-1] == '\t')) ve--;  /* as Windows: default's trailing blanks go */
    if (path && app && key && (buf = read_all(path, &len)) && find(buf, len, app, key, &h) == 2) {
        v = h.val; ve = h.val_end;
        if (ve - v >= 2 && (*v == '"' || *v == '\'') && ve[-1] == *v) { v++; ve--; }
    }
    n = (size_t)(ve - v) < (size_t)size - 1 ? (size_t)(ve - v) : (size_t)size - 1;
    memcpy(ret, v, n);
    ret[n] = 0;
    free(buf); free(path);
    return (int)n;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *str, const char *file)
{
    char *path = unix_path(file), *buf = NULL, *add = NULL;
    size_t len = 0, from, to;
    struct hit h;
    int state, ok = 0;
    FILE *f;
    if (!path || !app || !(buf = read_all(path, &len))) goto out;
    state = find(buf, len, app, key, &h);
    if (!key || !str) {                        /* delete the section or the key */
        if ((!key && state == 0) || (key && state != 2)) { ok = 1; goto out; }
        from = key ? h.key_start : h.sec_start;
        to = key ? h.key_stop : h.sec_stop;
    } else {
        from = to = state == 0 ? len : state == 1 ? h.ins : h.key_start;
        if (state == 2) to = h.key_stop;
        if (!(add = malloc(strlen(app) + strlen(key) + strlen(str) + 16))) goto out;
        sprintf(add, "%s%s%s%s%.*s=%s\r\n",
                from > 0 && buf[from - 1] != '\n' ? "\r\n" : "",
                state == 0 ? "[" : "", state == 0 ? app : "", state == 0 ? "]\r\n" : "",
                state == 2 ? (int)(h.name_end - h.name) : (int)strlen(key),
                state == 2 ? h.name : key, str);
    }
    if (!(f = fopen(path, "wb"))) goto out;
    ok = fwrite(buf, 1, from, f) == from
         && (!add || fputs(add, f) >= 0)
         && fwrite(buf + to, 1, len - to, f) == len - to;
    ok = (fclose(f) == 0) && ok;
out:
    free(add); free(buf); free(path);
    return ok;
}
