/* Stand-in for kernel32's GetPrivateProfileStringW and WritePrivateProfileStringW, for Mono, which
 * looks for libkernel32.so beside the assembly that declares them (kernel32.targets builds it there).
 * Mono hands the strings of a VB Declare over as UTF-8 char*, takes nSize as the size in bytes of
 * the buffer it copies back, and the count returned is in characters.
 * The INI rules kept: section and key names match trimmed and case-insensitively (ASCII), a value is
 * trimmed, a missing key gives the default; writing creates the file, the section and the key, or
 * replaces the value. Lines starting with ';' are comments. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct {
    const char *p;  /* start of the line */
    size_t n;       /* its length without the line end */
    size_t eol;     /* bytes of the line end: 0 or 1 */
} line_t;

/* The whole file, NUL-terminated; NULL when it cannot be read. */
static char *read_file(const char *path, size_t *len)
{
    FILE *f = fopen(path, "rb");
    char *buf;
    long size;

    *len = 0;
    if (f == NULL)
        return NULL;
    if (fseek(f, 0, SEEK_END) != 0 || (size = ftell(f)) < 0 || fseek(f, 0, SEEK_SET) != 0) {
        fclose(f);
        return NULL;
    }
    buf = malloc((size_t)size + 1);
    if (buf != NULL) {
        *len = fread(buf, 1, (size_t)size, f);
        buf[*len] = '\0';
    }
    fclose(f);
    return buf;
}

static line_t *split_lines(const char *buf, size_t len, size_t *count)
{
    line_t *lines = malloc((len + 1) * sizeof(line_t));
    size_t i = 0;

    *count = 0;
    if (lines == NULL)
        return NULL;
    while (i < len) {
        line_t *l = &lines[(*count)++];
        l->p = buf + i;
        while (i < len && buf[i] != '\n')
            i++;
        l->n = (size_t)(buf + i - l->p);
        l->eol = 0;
        if (i < len) {
            l->eol = 1;
            i++;
        }
    }
    return lines;
}

static void trim(const char **p, size_t *n)
{
    while (*n > 0 && isspace((unsigned char)**p)) {
        (*p)++;
        (*n)--;
    }
    while (*n > 0 && isspace((unsigned char)(*p)[*n - 1]))
        (*n)--;
}

/* Whether the text p[0..n) names the NUL-terminated name, both trimmed, case ignored. */
static int same_name(const char *p, size_t n, const char *name)
{
    size_t m = strlen(name);

    trim(&p, &n);
    trim(&name, &m);
    return n == m && strncasecmp(p, name, n) == 0;
}

/* The name of a "[section]" line. */
static int section_of(const line_t *l, const char **name, size_t *n)
{
    const char *p = l->p, *end;
    size_t len = l->n;

    trim(&p, &len);
    if (len < 2 || p[0] != '[' || (end = memchr(p, ']', len)) == NULL)
        return 0;
    *name = p + 1;
    *n = (size_t)(end - p - 1);
    return 1;
}

/* The key and value of a "key=value" line. */
static int entry_of(const line_t *l, const char **key, size_t *klen, const char **val, size_t *vlen)
{
    const char *p = l->p, *eq;
    size_t len = l->n;

    trim(&p, &len);
    if (len == 0 || p[0] == ';' || p[0] == '[' || (eq = memchr(p, '=', len)) == NULL)
        return 0;
    *key = p;
    *klen = (size_t)(eq - p);
    *val = eq + 1;
    *vlen = len - *klen - 1;
    trim(val, vlen);
    return 1;
}

/* Finds the section: its header line, the end of its lines, and the line of the key (-1 if none). */
static int find_section(const line_t *lines, size_t count, const char *app, const char *key,
                        size_t *first, size_t *end, long *keyline)
{
    size_t i;
    const char *name, *k, *v;
    size_t n, kn, vn;

    *keyline = -1;
    for (i = 0; i < count; i++)
        if (section_of(&lines[i], &name, &n) && same_name(name, n, app))
            break;
    if (i == count)
        return 0;
    *first = i;
    for (i = i + 1; i < count && !section_of(&lines[i], &name, &n); i++)
        if (*keyline < 0 && entry_of(&lines[i], &k, &kn, &v, &vn) && same_name(k, kn, key))
            *keyline = (long)i;
    *end = i;
    return 1;
}

/* Copies at most size - 1 bytes, cut on a character boundary; returns the characters copied. */
static int copy_out(char *ret, int size, const char *val, size_t vlen)
{
    size_t n = vlen, i;
    int chars = 0;

    if (n > (size_t)size - 1) {
        n = (size_t)size - 1;
        while (n > 0 && ((unsigned char)val[n] & 0xC0) == 0x80)
            n--;
    }
    memcpy(ret, val, n);
    ret[n] = '\0';
    for (i = 0; i < n; i++)
        if (((unsigned char)val[i] & 0xC0) != 0x80)
            chars++;
    return chars;
}

int GetPrivateProfileStringW(const char *app, const char *key, const char *def, char *ret, int size,
                             const char *file)
{
    size_t len = 0, count = 0, first, end, vlen;
    char *buf = NULL;
    line_t *lines = NULL;
    long keyline;
    const char *k, *val = NULL;
    size_t kn;
    int result;

    if (ret == NULL || size <= 0)
        return 0;
    if (app != NULL && key != NULL && file != NULL && (buf = read_file(file, &len)) != NULL &&
        (lines = split_lines(buf, len, &count)) != NULL &&
        find_section(lines, count, app, key, &first, &end, &keyline) && keyline >= 0) {
        entry_of(&lines[keyline], &k, &kn, &val, &vlen);
    }
    if (val == NULL) {
        val = def != NULL ? def : "";
        vlen = strlen(val);
        while (vlen > 0 && isspace((unsigned char)val[vlen - 1]))
            vlen--;
    }
    result = copy_out(ret, size, val, vlen);
    free(lines);
    free(buf);
    return result;
}

int WritePrivateProfileStringW(const char *app, const char *key, const char *str, const char *file)
{
    size_t len = 0, count = 0, first = 0, end = 0, insert = 0, i;
    char *buf;
    line_t *lines;
    long keyline = -1;
    int found;
    FILE *f;

    if (app == NULL || file == NULL)
        return 0;
    buf = read_file(file, &len);
    lines = split_lines(buf != NULL ? buf : "", len, &count);
    if (lines == NULL) {
        free(buf);
        return 0;
    }
    found = find_section(lines, count, app, key, &first, &end, &keyline);
    /* A new key goes after the section's last line that is not blank. */
    insert = first + 1;
    for (i = first + 1; found && i < end; i++) {
        const char *p = lines[i].p;
        size_t n = lines[i].n;
        trim(&p, &n);
        if (n > 0)
            insert = i + 1;
    }

    f = fopen(file, "wb");
    if (f == NULL) {
        free(lines);
        free(buf);
        return 0;
    }
    for (i = 0; i < count; i++) {
        if ((long)i == keyline) {
            fprintf(f, "%s=%s\n", key, str);
            continue;
        }
        fwrite(lines[i].p, 1, lines[i].n + lines[i].eol, f);
        if (lines[i].eol == 0)
            fputc('\n', f);
        if (found && keyline < 0 && i + 1 == insert)
            fprintf(f, "%s=%s\n", key, str);
    }
    if (!found)
        fprintf(f, "[%s]\n%s=%s\n", app, key, str);
    i = ferror(f) == 0;
    if (fclose(f) != 0)
        i = 0;
    free(lines);
    free(buf);
    return (int)i;
}
