/*
 * Stand-in for the three kernel32.dll calls of MdApi.vb (Windows INI file API), built as
 * libkernel32.so so that Mono loads it for "kernel32.dll" on Linux. It reads and writes real INI
 * files: [Section] lines, Key=Value lines, keys and sections matched without regard to case.
 * Lengths are counted in characters (UTF-8 sequences), as the ANSI API counts them. Windows
 * paths ("dir\siga2.ini") are read with '/' for '\\'.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static char *trim(char *s)
{
    char *e;
    while (*s && isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

static FILE *open_path(const char *path, const char *mode)
{
    char local[4096], *p;
    snprintf(local, sizeof local, "%s", path);
    for (p = local; *p; p++)
        if (*p == '\\') *p = '/';
    return fopen(local, mode);
}

static char *read_file(const char *path)
{
    FILE *f = open_path(path, "rb");
    long n;
    char *buf;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    buf = malloc(n + 1);
    n = (long)fread(buf, 1, n, f);
    buf[n] = 0;
    fclose(f);
    return buf;
}

/* Copies at most size-1 characters of src into dst and returns how many characters it copied. */
static int copy_chars(char *dst, const char *src, int size)
{
    int chars = 0;
    const char *p = src;
    if (size <= 0) return 0;
    while (*p && chars < size - 1) {
        const char *q = p + 1;
        while ((*q & 0xC0) == 0x80) q++;
        p = q;
        chars++;
    }
    memcpy(dst, src, p - src);
    dst[p - src] = 0;
    return chars;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *ret, int size, const char *file)
{
    char *text = read_file(file), *line, *save = NULL;
    int in_section = 0, n;
    const char *found = NULL;
    if (text) {
        for (line = strtok_r(text, "\r\n", &save); line; line = strtok_r(NULL, "\r\n", &save)) {
            char *l = trim(line), *eq;
            if (*l == '[') {
                char *end = strchr(l, ']');
                if (end) *end = 0;
                in_section = strcasecmp(trim(l + 1), section) == 0;
            } else if (in_section && (eq = strchr(l, '=')) != NULL) {
                *eq = 0;
                if (strcasecmp(trim(l), key) == 0) { found = trim(eq + 1); break; }
            }
        }
    }
    n = copy_chars(ret, found ? found : (def ? def : ""), size);
    free(text);
    return n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char *text = read_file(file), *p, *next;
    FILE *out;
    int in_section = 0, section_seen = 0, written = 0;
    size_t len;
    out = open_path(file, "wb");
    if (!out) { free(text); return 0; }
    for (p = text; p && *p; p = next) {
        char copy[4096], *l, *eq;
        next = strchr(p, '\n');
        next = next ? next + 1 : p + strlen(p);
        len = (size_t)(next - p) < sizeof copy ? (size_t)(next - p) : sizeof copy - 1;
        memcpy(copy, p, len);
        copy[len] = 0;
        l = trim(copy);
        if (*l == '[') {
            char *end = strchr(l, ']');
            if (in_section && !written) { fprintf(out, "%s=%s\r\n", key, value); written = 1; }
            if (end) *end = 0;
            in_section = strcasecmp(trim(l + 1), section) == 0;
            section_seen |= in_section;
        } else if (in_section && (eq = strchr(l, '=')) != NULL) {
            *eq = 0;
            if (strcasecmp(trim(l), key) == 0) {
                if (!written) fprintf(out, "%s=%s\r\n", key, value);
                written = 1;
                continue;
            }
        }
        fwrite(p, 1, next - p, out);
    }
    if (!written) {
        if (!section_seen) fprintf(out, "[%s]\r\n", section);
        fprintf(out, "%s=%s\r\n", key, value);
    }
    fclose(out);
    free(text);
    return 1;
}

long GetWindowsDirectoryA(char *buffer, long size)
{
    const char *dir = getenv("WINDIR");
    return copy_chars(buffer, dir ? dir : "/", (int)size);
}
