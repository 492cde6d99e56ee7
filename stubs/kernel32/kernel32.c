/* Stand-in for the Windows kernel32 profile (INI file) calls GetPrivateProfileString(W) and
 * WritePrivateProfileString(W), which mono does not have. Built as libkernel32.so by
 * kernel32.targets with the machine's cc and found by mono through a <dllmap> (or by name).
 * Strings are UTF-8, as mono passes them (see GetPrivateProfileStringW).
 * Section and key names match without regard to case, as on Windows. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static char *read_file(const char *path)
{
    FILE *f = fopen(path, "rb");
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    fseek(f, 0, SEEK_SET);
    char *s = malloc(n + 1);
    n = (long)fread(s, 1, n, f);
    s[n] = 0;
    fclose(f);
    return s;
}

static char *fix_path(const char *p)
{
    char *s = strdup(p);
    for (char *c = s; *c; c++) if (*c == '\\') *c = '/';
    return s;
}

/* trims blanks at both ends of [b, e) */
static void trim(const char **b, const char **e)
{
    while (*b < *e && isspace((unsigned char)**b)) (*b)++;
    while (*e > *b && isspace((unsigned char)(*e)[-1])) (*e)--;
}

static int same(const char *b, const char *e, const char *name)
{
    size_t n = strlen(name);
    return (size_t)(e - b) == n && strncasecmp(b, name, n) == 0;
}

/* Line at s: sets [lb, le) to the trimmed text and returns the start of the next line. */
static const char *next_line(const char *s, const char **lb, const char **le)
{
    const char *e = strchr(s, '\n');
    const char *nx = e ? e + 1 : s + strlen(s);
    if (!e) e = nx;
    *lb = s; *le = e;
    trim(lb, le);
    return nx;
}

static int is_section(const char *b, const char *e, const char **nb, const char **ne)
{
    if (e - b < 2 || *b != '[') return 0;
    const char *c = memchr(b, ']', e - b);
    if (!c) return 0;
    *nb = b + 1; *ne = c;
    trim(nb, ne);
    return 1;
}

/* appends [b, e) to out (size n, position *pos) as a NUL-ended item; returns 0 when full */
static int put_item(char *out, int n, int *pos, const char *b, const char *e)
{
    int len = (int)(e - b);
    if (*pos + len + 2 > n) {
        int room = n - *pos - 2;
        if (room > 0) { memcpy(out + *pos, b, room); *pos += room; }
        if (*pos < n - 1) out[(*pos)++] = 0;
        return 0;
    }
    memcpy(out + *pos, b, len);
    *pos += len;
    out[(*pos)++] = 0;
    return 1;
}

static int get_profile(const char *app, const char *key, const char *def, char *out, int n, const char *file)
{
    if (!out || n <= 0) return 0;
    char *path = fix_path(file ? file : "");
    char *text = read_file(path);
    free(path);
    int pos = 0, full = 0;
    const char *s = text ? text : "", *lb, *le, *nb, *ne;
    int in = 0;
    while (*s) {
        s = next_line(s, &lb, &le);
        if (lb == le || *lb == ';') continue;
        if (is_section(lb, le, &nb, &ne)) {
            in = app && same(nb, ne, app);
            if (!app && !full) full = !put_item(out, n, &pos, nb, ne);
            continue;
        }
        if (!in) continue;
        const char *eq = memchr(lb, '=', le - lb);
        const char *kb = lb, *ke = eq ? eq : le;
        trim(&kb, &ke);
        if (!key) {
            if (!full) full = !put_item(out, n, &pos, kb, ke);
            continue;
        }
        if (eq && same(kb, ke, key)) {
            const char *vb = eq + 1, *ve = le;
            trim(&vb, &ve);
            if (ve - vb >= 2 && (*vb == '"' || *vb == '\'') && ve[-1] == *vb) { vb++; ve--; }
            int len = (int)(ve - vb);
            if (len > n - 1) len = n - 1;
            memcpy(out, vb, len);
            out[len] = 0;
            free(text);
            return len;
        }
    }
    free(text);
    if (!app || !key) {
        /* lists end with a second NUL; a list cut short returns n - 2 */
        if (pos >= n) pos = n - 1;
        out[pos] = 0;
        if (pos == 0 && n > 1) out[1] = 0;
        return full ? (n > 2 ? n - 2 : 0) : (pos > 0 ? pos : 0);
    }
    const char *db = def ? def : "", *de = db + strlen(db);
    while (de > db && de[-1] == ' ') de--;
    int len = (int)(de - db);
    if (len > n - 1) len = n - 1;
    memcpy(out, db, len);
    out[len] = 0;
    return len;
}

/* puts "key=val" at ins (after the section's last line), moving what follows down */
static void add_line(char *ins, char **o, const char *key, const char *val, const char *nl)
{
    char line[8192];
    int n = snprintf(line, sizeof line, "%s=%s%s", key, val, nl);
    if (n >= (int)sizeof line) n = sizeof line - 1;
    memmove(ins + n, ins, *o - ins);
    memcpy(ins, line, n);
    *o += n;
}

static int write_profile(const char *app, const char *key, const char *val, const char *file)
{
    if (!app || !file) return 0;
    char *path = fix_path(file);
    char *text = read_file(path);
    const char *nl = text && strstr(text, "\r\n") ? "\r\n" : "\n";
    size_t cap = (text ? strlen(text) : 0) + strlen(app) + (key ? strlen(key) : 0) + (val ? strlen(val) : 0) + 16;
    char *out = malloc(cap), *o = out;
    const char *s = text ? text : "", *lb, *le, *nb, *ne;
    int in = 0, found_sec = 0, done = 0;
    char *ins = NULL; /* end of the last non-blank line of the section written to */
    while (*s) {
        const char *ls = s;
        s = next_line(s, &lb, &le);
        if (is_section(lb, le, &nb, &ne)) {
            if (in && !done && key && val) { add_line(ins, &o, key, val, nl); done = 1; }
            in = same(nb, ne, app);
            if (in) found_sec = 1;
        } else if (in && key && lb != le && *lb != ';') {
            const char *eq = memchr(lb, '=', le - lb);
            const char *kb = lb, *ke = eq ? eq : le;
            trim(&kb, &ke);
            if (same(kb, ke, key)) {
                if (val && !done) o += sprintf(o, "%s=%s%s", key, val, nl);
                done = 1;
                continue;
            }
        }
        if (in && !key) continue; /* deleting the whole section */
        memcpy(o, ls, s - ls);
        o += s - ls;
        if (s > ls && s[-1] != '\n') o += sprintf(o, "%s", nl);
        if (in && lb != le) ins = o;
    }
    if (key && val && !done) {
        if (found_sec) add_line(ins, &o, key, val, nl);
        else { o += sprintf(o, "[%s]%s", app, nl); o += sprintf(o, "%s=%s%s", key, val, nl); }
    }
    *o = 0;
    FILE *f = fopen(path, "wb");
    int ok = 0;
    if (f) { ok = fwrite(out, 1, o - out, f) == (size_t)(o - out); fclose(f); }
    free(out); free(text); free(path);
    return ok;
}

/* VB's Declare Unicode passes every String (ByVal String, marshalled VBByRefStr) by reference;
   mono hands such strings over as UTF-8 bytes whatever the CharSet, and reads the returned-string
   buffer back the same way. So the W entry points take UTF-8 like the plain ones; the count
   returned is in characters. */
int GetPrivateProfileStringW(const char *app, const char *key, const char *def, char *out, int n, const char *file)
{
    int len = get_profile(app, key, def, out, n, file);
    int k = 0;
    for (int i = 0; i < len; i++) if (((unsigned char)out[i] & 0xC0) != 0x80) k += (unsigned char)out[i] >= 0xF0 ? 2 : 1;
    return k;
}

int WritePrivateProfileStringW(const char *app, const char *key, const char *val, const char *file)
{
    return write_profile(app, key, val, file);
}

int GetPrivateProfileString(const char *app, const char *key, const char *def, char *out, int n, const char *file)
{
    return get_profile(app, key, def, out, n, file);
}

long WritePrivateProfileString(const char *app, const char *key, const char *val, const char *file)
{
    return write_profile(app, key, val, file);
}
