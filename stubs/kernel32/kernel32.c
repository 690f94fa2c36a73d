/* Stand-in for the two Windows kernel32 calls that IniFile.cs imports, GetPrivateProfileString and
   WritePrivateProfileString, built into libkernel32.so beside srvAutoUpdateSSE.exe, where Mono
   finds it for [DllImport("kernel32")]. As on Windows: section and key names match without regard
   to case; a missing file, section or key gives the default; the value is cut to size - 1
   characters and the call returns its length; a write makes the file, the section or the key as
   needed and keeps the rest of the file as it was. Backslashes in the path are turned into '/'. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++) if (*c == '\\') *c = '/';
    return p;
}

static char *read_all(const char *path)
{
    char *p = unix_path(path), *text = NULL;
    FILE *f = fopen(p, "rb");
    long n;
    free(p);
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    text = calloc(n + 1, 1);
    if (fread(text, 1, n, f) != (size_t)n) text[0] = 0;
    fclose(f);
    return text;
}

/* The span [*b, *e) trimmed of white space. */
static void trim(const char **b, const char **e)
{
    while (*b < *e && isspace((unsigned char)**b)) (*b)++;
    while (*e > *b && isspace((unsigned char)(*e)[-1])) (*e)--;
}

static int same(const char *b, const char *e, const char *name)
{
    return (size_t)(e - b) == strlen(name) && strncasecmp(b, name, e - b) == 0;
}

/* Walks the lines of text. For the section, sets *sec to the line after its header (or NULL);
   for the key within it, sets *line to its line and *val, *vend to its trimmed value (or NULL);
   *end is where the section's last non-blank line ends. */
static void find(const char *text, const char *section, const char *key, const char **sec,
                 const char **line, const char **val, const char **vend, const char **end)
{
    const char *p = text;
    int in = 0;
    *sec = *line = *val = *vend = *end = NULL;
    while (*p) {
        const char *nl = strchr(p, '\n'), *b = p, *e = nl ? nl : p + strlen(p);
        trim(&b, &e);
        if (b < e && *b == '[') {
            const char *n = b + 1, *ne = memchr(n, ']', e - n);
            if (in) return;
            if (ne) { trim(&n, &ne); in = same(n, ne, section); }
            if (in) *sec = *end = nl ? nl + 1 : e;
        } else if (in && b < e) {
            const char *eq = memchr(b, '=', e - b);
            *end = nl ? nl + 1 : e;
            if (eq && *b != ';') {
                const char *k = b, *ke = eq, *v = eq + 1, *ve = e;
                trim(&k, &ke);
                trim(&v, &ve);
                if (v == ve) v = ve = eq + 1; /* an empty value stands right after '=' */
                if (!*line && same(k, ke, key)) { *line = p; *val = v; *vend = ve; }
            }
        }
        p = nl ? nl + 1 : e;
    }
}

int GetPrivateProfileString(const char *section, const char *key, const char *def, char *ret,
                            int size, const char *path)
{
    char *text = read_all(path);
    const char *sec, *line, *v, *ve, *end;
    size_t n;
    if (size <= 0) { free(text); return 0; }
    if (text) find(text, section, key, &sec, &line, &v, &ve, &end);
    if (!text || !line) { v = def ? def : ""; ve = v + strlen(v); }
    n = ve - v;
    if (n > (size_t)size - 1) {
        n = size - 1;
        while (n > 0 && ((unsigned char)v[n] & 0xC0) == 0x80) n--; /* no half UTF-8 character */
    }
    memcpy(ret, v, n);
    ret[n] = 0;
    free(text);
    return (int)n;
}

long WritePrivateProfileString(const char *section, const char *key, const char *val,
                               const char *path)
{
    char *text = read_all(path), *p = unix_path(path);
    const char *sec, *line, *v, *ve, *end, *eol;
    FILE *f;
    if (!text) text = calloc(1, 1);
    eol = strstr(text, "\r\n") ? "\r\n" : "\n";
    find(text, section, key, &sec, &line, &v, &ve, &end);
    f = fopen(p, "wb");
    free(p);
    if (!f) { free(text); return 0; }
    if (line) { /* the key's line: only its value changes */
        fwrite(text, 1, v - text, f);
        fputs(val ? val : "", f);
        fputs(ve, f);
    } else if (sec) { /* a new key at the end of its section */
        fwrite(text, 1, end - text, f);
        if (end > text && end[-1] != '\n') fputs(eol, f);
        fprintf(f, "%s=%s%s", key, val ? val : "", eol);
        fputs(end, f);
    } else { /* a new section at the end of the file */
        size_t n = strlen(text);
        fputs(text, f);
        if (n > 0 && text[n - 1] != '\n') fputs(eol, f);
        fprintf(f, "[%s]%s%s=%s%s", section, eol, key, val ? val : "", eol);
    }
    fclose(f);
    free(text);
    return 1;
}
