/* Stand-in for KERNEL32.DLL off Windows: the four private-profile functions (ANSI entry points)
   that src/ediIniD.vb declares, working on the INI file lpFileName. kernel32.targets builds it and
   ZenvaVex.dll.config maps KERNEL32.DLL to it under Mono. A null pointer finds or writes nothing. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *slurp(const char *file)
{
    FILE *f = file ? fopen(file, "rb") : NULL;
    char *text = NULL;
    long n;

    if (f && !fseek(f, 0, SEEK_END) && (n = ftell(f)) >= 0 && (text = malloc(n + 1))) {
        rewind(f);
        text[fread(text, 1, n, f)] = 0;
    }
    if (f)
        fclose(f);
    return text;
}

static void trim(const char **s, size_t *n)
{
    while (*n && isspace((unsigned char)**s))
        ++*s, --*n;
    while (*n && isspace((unsigned char)(*s)[*n - 1]))
        --*n;
}

/* Whether s[0..n) is the caller's name, blanks trimmed and case ignored. */
static int same(const char *s, size_t n, const char *name)
{
    size_t len = strlen(name);

    trim(&name, &len);
    return len == n && !strncasecmp(s, name, n);
}

/* Takes the line at *pos, trimmed, into *s and *n, and moves *pos past it. Returns 1 for a
   section header, its name in *s, *n; 2 for a line of key, its value in *s, *n; else 0. */
static int line(const char **pos, const char **s, size_t *n, const char *key)
{
    const char *end = strchr(*pos, '\n'), *mark, *name;
    size_t len;

    if (!end)
        end = *pos + strlen(*pos);
    *s = *pos, *n = end - *pos;
    *pos = *end ? end + 1 : end;
    trim(s, n);
    if (*n && **s == '[' && (mark = memchr(*s, ']', *n))) {
        ++*s, *n = mark - *s;
        trim(s, n);
        return 1;
    }
    if (!key || !*n || **s == ';' || !(mark = memchr(*s, '=', *n)))
        return 0;
    name = *s, len = mark - *s;
    trim(&name, &len);
    if (!same(name, len, key))
        return 0;
    *n -= mark + 1 - *s, *s = mark + 1;
    trim(s, n);
    return 2;
}

/* Copies len bytes of src and a NUL into buf, cut to fit between UTF-8 characters; a list ends
   in two NULs, even when cut. Returns the count copied. */
static int put(char *buf, int size, const char *src, size_t len, int list)
{
    if (!buf || size < 1 + list)
        return 0;
    if (len > (size_t)size - 1) {
        len = size - 1 - list;
        while (len && (src[len] & 0xC0) == 0x80)
            len--;
    }
    memcpy(buf, src, len);
    buf[len] = 0;
    if (list && len + 1 < (size_t)size)
        buf[len + 1] = 0;
    return (int)len;
}

/* The section names (names), or the lines of section app, each followed by a NUL. */
static int list(int names, const char *app, char *buf, int size, const char *file)
{
    char *text = slurp(file), *out = text ? malloc(strlen(text) + 1) : NULL;
    const char *pos = out ? text : "", *s;
    size_t n, len = 0;
    int in = 0, kind, r;

    while (*pos) {
        if ((kind = line(&pos, &s, &n, NULL)) == 1)
            in = !names && app && same(s, n, app);
        if (kind ? names : in && n && *s != ';')
            memcpy(out + len, s, n), len += n, out[len++] = 0;
    }
    r = put(buf, size, out ? out : "", len, 1);
    free(out);
    free(text);
    return r;
}

int GetPrivateProfileSectionNamesA(char *buf, int size, const char *file)
{
    return list(1, NULL, buf, size, file);
}

int GetPrivateProfileSectionA(const char *app, char *buf, int size, const char *file)
{
    return list(0, app, buf, size, file);
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *buf,
                             int size, const char *file)
{
    char *text = app && key ? slurp(file) : NULL;
    const char *pos = text ? text : "", *s, *value = def ? def : "";
    size_t n, len = strlen(value);
    int in = 0, kind, r;

    while (*pos)
        if ((kind = line(&pos, &s, &n, key)) == 1)
            in = same(s, n, app);
        else if (kind && in) {
            value = s, len = n;
            break;
        }
    r = put(buf, size, value, len, 0);
    free(text);
    return r;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *value,
                               const char *file)
{
    char *text;
    const char *pos, *start, *s, *cut = NULL, *rest = NULL, *nl;
    size_t n;
    int in = 0, kind, ok;
    FILE *f;

    if (!app || !key || !value || !file || (!(text = slurp(file)) && !(text = calloc(1, 1))))
        return 0;
    /* The key's line goes in place of its old line, else after the last line of its section. */
    for (pos = text; *pos;) {
        start = pos;
        if ((kind = line(&pos, &s, &n, key)) == 1 && in)
            break;
        if (kind == 1)
            in = same(s, n, app);
        if (in && kind == 2) {
            cut = start, rest = pos;
            break;
        }
        if (in && (kind || n))
            cut = rest = pos;
    }
    if (!cut)
        cut = rest = text + strlen(text);
    nl = cut > text && cut[-1] != '\n' ? "\n" : "";
    if ((ok = (f = fopen(file, "wb")) != NULL)) {
        fwrite(text, 1, cut - text, f);
        if (!in)
            fprintf(f, "%s[%s]\n", nl, app), nl = "";
        fprintf(f, "%s%s=%s\n%s", nl, key, value, rest);
        ok = !ferror(f);
        ok = !fclose(f) && ok;
    }
    free(text);
    return ok;
}
