/*
 * Stand-in for the Windows DLL functions that src/CF.vb declares (user32 MoveWindow,
 * kernel32 GetPrivateProfileString and WritePrivateProfileStringA), which Mono cannot load
 * on Linux. Built by stubs/env as lib/libuser32.so, found by Mono as "user32" through
 * LD_LIBRARY_PATH and, for the kernel32 imports, through LD_PRELOAD.
 *
 * The two profile functions read and write the INI file named in their last argument:
 * [section] headers and key=value lines, names compared without case. Mono hands the
 * strings over as UTF-8.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* There is no console window to move under Mono: report success. */
int MoveWindow(void *hwnd, int x, int y, int width, int height, int repaint)
{
    return 1;
}

/* Reads the whole file; an empty buffer for a missing file. */
static char *read_file(const char *path, size_t *len)
{
    FILE *f = fopen(path, "rb");
    char *buf;
    *len = 0;
    if (!f)
        return calloc(1, 1);
    fseek(f, 0, SEEK_END);
    *len = ftell(f);
    rewind(f);
    buf = malloc(*len + 1);
    *len = fread(buf, 1, *len, f);
    buf[*len] = 0;
    fclose(f);
    return buf;
}

/* Copies the line at *p without its line end and surrounding blanks; moves *p to the next line. */
static void next_line(const char **p, char *out, size_t size)
{
    const char *s = *p, *e = strchr(s, '\n');
    size_t n;
    if (!e)
        e = s + strlen(s);
    *p = *e ? e + 1 : e;
    while (s < e && (*s == ' ' || *s == '\t'))
        s++;
    while (e > s && (e[-1] == '\r' || e[-1] == ' ' || e[-1] == '\t'))
        e--;
    n = (size_t)(e - s) < size - 1 ? (size_t)(e - s) : size - 1;
    memcpy(out, s, n);
    out[n] = 0;
}

static int is_section(const char *line, const char *section)
{
    size_t n = strlen(section);
    return line[0] == '[' && strncasecmp(line + 1, section, n) == 0 && strcmp(line + 1 + n, "]") == 0;
}

/* The value of "key=value" when the line holds that key, else NULL. */
static const char *key_value(const char *line, const char *key)
{
    const char *eq = strchr(line, '=');
    size_t n;
    if (!eq || line[0] == '[')
        return NULL;
    n = eq - line;
    while (n > 0 && (line[n - 1] == ' ' || line[n - 1] == '\t'))
        n--;
    if (n != strlen(key) || strncasecmp(line, key, n) != 0)
        return NULL;
    for (eq++; *eq == ' ' || *eq == '\t'; eq++)
        ;
    return eq;
}

/*
 * Finds key in section. Returns the offset of the key's line (or -1) and sets *insert to the
 * offset just past the section's last line (or -1 when the section is missing).
 */
static long find_key(const char *text, const char *section, const char *key, long *insert, char *value, size_t size)
{
    const char *p = text;
    char line[4096];
    int in_section = 0;
    *insert = -1;
    while (*p) {
        long start = p - text;
        const char *v;
        next_line(&p, line, sizeof line);
        if (line[0] == '[') {
            in_section = is_section(line, section);
            if (in_section)
                *insert = p - text;
            continue;
        }
        if (!in_section)
            continue;
        if (line[0])
            *insert = p - text;
        v = key_value(line, key);
        if (v) {
            if (value)
                snprintf(value, size, "%s", v);
            return start;
        }
    }
    return -1;
}

unsigned int GetPrivateProfileString(const char *section, const char *key, const char *def,
                                     char *ret, unsigned int size, const char *path)
{
    size_t len;
    long insert;
    char *text = read_file(path, &len);
    if (size == 0) {
        free(text);
        return 0;
    }
    if (find_key(text, section, key, &insert, ret, size) < 0)
        snprintf(ret, size, "%s", def ? def : "");
    free(text);
    return strlen(ret);
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *path)
{
    size_t len;
    long insert, at, end;
    char *text = read_file(path, &len);
    FILE *f;
    at = find_key(text, section, key, &insert, NULL, 0);
    f = fopen(path, "wb");
    if (!f) {
        free(text);
        return 0;
    }
    if (at >= 0) {
        /* Replace the key's line. */
        const char *nl = strchr(text + at, '\n');
        end = nl ? nl + 1 - text : (long)len;
        fwrite(text, 1, at, f);
        fprintf(f, "%s=%s\r\n", key, value);
        fwrite(text + end, 1, len - end, f);
    } else if (insert >= 0) {
        /* Add the key at the end of its section. */
        fwrite(text, 1, insert, f);
        if (insert > 0 && text[insert - 1] != '\n')
            fputs("\r\n", f);
        fprintf(f, "%s=%s\r\n", key, value);
        fwrite(text + insert, 1, len - insert, f);
    } else {
        /* Add the section at the end of the file. */
        fwrite(text, 1, len, f);
        if (len > 0 && text[len - 1] != '\n')
            fputs("\r\n", f);
        fprintf(f, "[%s]\r\n%s=%s\r\n", section, key, value);
    }
    free(text);
    return fclose(f) == 0;
}
