/*
 * Stand-in for the three INI profile functions of Windows' KERNEL32.DLL that lib_common.vb
 * declares (GetPrivateProfileString, GetPrivateProfileInt, WritePrivateProfileString).
 * Windows DLLs are not to be had here: this small native library is preloaded into mono
 * (LD_PRELOAD), where Mono looks the names up. Mono passes the strings as UTF-8.
 * It reads and writes plain INI text: "[section]" lines and "key=value" lines.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Reads the whole file; returns NULL when it cannot be read. */
static char *read_all(const char *file)
{
    FILE *f = fopen(file, "rb");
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

static const char *skip_blank(const char *p, const char *end)
{
    while (p < end && (*p == ' ' || *p == '\t')) p++;
    return p;
}

/* Trimmed length of [p, end) without trailing blanks and carriage returns. */
static size_t trimmed(const char *p, const char *end)
{
    while (end > p && (end[-1] == ' ' || end[-1] == '\t' || end[-1] == '\r')) end--;
    return end - p;
}

static int same(const char *p, size_t n, const char *name)
{
    return strlen(name) == n && strncasecmp(p, name, n) == 0;
}

/*
 * Finds key in section within text. Sets val and val_len to the value, line_end to the end of
 * the key's line (or of the section's last line when the key is absent, -1 when the section is
 * absent). Returns 1 when the key is there.
 */
static int find(const char *text, const char *sec, const char *key,
                const char **val, size_t *val_len, long *line_end)
{
    int in_sec = 0;
    const char *p = text;
    *line_end = -1;
    while (*p) {
        const char *eol = strchr(p, '\n');
        const char *end = eol ? eol : p + strlen(p);
        const char *next = eol ? eol + 1 : end;
        const char *q = skip_blank(p, end);
        if (q < end && *q == '[') {
            const char *close = memchr(q, ']', end - q);
            in_sec = close && same(q + 1, trimmed(q + 1, close), sec);
            if (in_sec) *line_end = next - text;
        } else if (in_sec) {
            const char *eq = memchr(q, '=', end - q);
            if (eq && same(q, trimmed(q, eq), key)) {
                const char *v = skip_blank(eq + 1, end);
                *val = v;
                *val_len = trimmed(v, end);
                *line_end = next - text;
                return 1;
            }
            if (trimmed(q, end) > 0) *line_end = next - text;
        }
        p = next;
    }
    return 0;
}

int GetPrivateProfileString(const char *sec, const char *key, const char *def,
                            char *buf, int size, const char *file)
{
    char *text = read_all(file);
    const char *val = def ? def : "";
    size_t len = strlen(val);
    long line_end;
    if (text) find(text, sec, key, &val, &len, &line_end);
    /* at most size - 1 characters (UTF-8 continuation bytes do not count) */
    size_t n = 0;
    int chars = 0;
    for (; n < len; n++) {
        if (((unsigned char)val[n] & 0xC0) != 0x80) {
            if (chars == size - 1) break;
            chars++;
        }
    }
    if (size > 0) {
        memcpy(buf, val, n);
        buf[n] = 0;
    }
    free(text);
    return chars;
}

int GetPrivateProfileInt(const char *sec, const char *key, int def, const char *file)
{
    char *text = read_all(file);
    const char *val;
    size_t len;
    long line_end;
    int ret = def;
    if (text && find(text, sec, key, &val, &len, &line_end) && len > 0)
        ret = (int)strtol(val, NULL, 10);
    free(text);
    return ret;
}

int WritePrivateProfileString(const char *sec, const char *key, const char *str, const char *file)
{
    char *text = read_all(file);
    const char *val = NULL;
    size_t len = 0;
    long line_end;
    const char *old = text ? text : "";
    int found = find(old, sec, key, &val, &len, &line_end);
    FILE *f = fopen(file, "wb");
    if (!f) {
        free(text);
        return 0;
    }
    if (found) {
        /* the value is replaced, the rest of the line (its line end) is kept */
        fwrite(old, 1, val - old, f);
        fputs(str ? str : "", f);
        fputs(val + len, f);
    } else if (line_end >= 0) {
        /* a new key at the end of its section */
        fwrite(old, 1, line_end, f);
        if (line_end > 0 && old[line_end - 1] != '\n') fputs("\n", f);
        fprintf(f, "%s=%s\n", key, str ? str : "");
        fputs(old + line_end, f);
    } else {
        /* a new section at the end of the file */
        fputs(old, f);
        if (*old && old[strlen(old) - 1] != '\n') fputs("\n", f);
        fprintf(f, "[%s]\n%s=%s\n", sec, key, str ? str : "");
    }
    fclose(f);
    free(text);
    return 1;
}
