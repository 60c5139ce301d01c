/*
 * Replacement for the three Windows calls that INISettings declares, for systems without
 * kernel32 and shell32. src/app.config maps kernel32.dll, kernel32 and shell32.dll here
 * everywhere but on Windows.
 *
 * GetPrivateProfileStringA and WritePrivateProfileStringA work on a real INI file of
 * [section] and key=value lines; section and key names match without regard to case.
 * ShellExecuteA stands for the Windows shell: it "opens" a file by printing its path and
 * its text on standard output.
 * In every file name a "\" is a path separator.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define SE_FILE_OPENED 42        /* ShellExecute: above 32 is success */
#define SE_ERR_FNF 2             /* ShellExecute: file not found */

static char *unix_path(const char *name)
{
    char *path = strdup(name), *p;
    for (p = path; *p; p++)
        if (*p == '\\')
            *p = '/';
    return path;
}

/* The whole file as a string, or NULL when it can't be read. */
static char *read_file(const char *name)
{
    char *path = unix_path(name), *text = NULL;
    FILE *f = fopen(path, "rb");
    long size;
    free(path);
    if (!f)
        return NULL;
    if (fseek(f, 0, SEEK_END) == 0 && (size = ftell(f)) >= 0 && fseek(f, 0, SEEK_SET) == 0) {
        text = malloc(size + 1);
        if (text && fread(text, 1, size, f) == (size_t)size)
            text[size] = '\0';
        else {
            free(text);
            text = NULL;
        }
    }
    fclose(f);
    return text;
}

/* Whether the text from start to end, less surrounding blanks, is name, ignoring case. */
static int same_name(const char *start, const char *end, const char *name)
{
    while (start < end && (*start == ' ' || *start == '\t'))
        start++;
    while (end > start && (end[-1] == ' ' || end[-1] == '\t' || end[-1] == '\r'))
        end--;
    return (size_t)(end - start) == strlen(name) && strncasecmp(start, name, end - start) == 0;
}

struct place {
    int in_file;                   /* the section is in the file */
    size_t section_end;            /* where a new key of the section goes */
    int has_key;                   /* the key is in the section */
    size_t line_start, line_end;   /* the key's line, with its line break */
    size_t value_start, value_end; /* its value, less surrounding blanks */
};

/* Finds a section and a key in INI text. */
static struct place find(const char *text, const char *section, const char *key)
{
    struct place at = {0};
    int inside = 0;
    const char *line = text;
    while (*line) {
        const char *end = strchr(line, '\n'), *next, *p = line, *eq;
        if (!end)
            end = line + strlen(line);
        next = *end ? end + 1 : end;
        while (p < end && (*p == ' ' || *p == '\t'))
            p++;
        if (*p == '[') {
            const char *close = memchr(p, ']', end - p);
            if (inside)
                break;
            inside = close && same_name(p + 1, close, section);
            if (inside)
                at.in_file = 1;
        } else if (inside && (eq = memchr(p, '=', end - p)) && !at.has_key && same_name(p, eq, key)) {
            const char *v = eq + 1, *w = end;
            while (v < w && (*v == ' ' || *v == '\t'))
                v++;
            while (w > v && (w[-1] == ' ' || w[-1] == '\t' || w[-1] == '\r'))
                w--;
            at.has_key = 1;
            at.line_start = line - text;
            at.line_end = next - text;
            at.value_start = v - text;
            at.value_end = w - text;
        }
        line = next;
        if (inside)
            at.section_end = line - text;
    }
    return at;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buffer, int size, const char *file)
{
    char *text = read_file(file);
    const char *value = def ? def : "";
    size_t length = strlen(value);
    if (size <= 0)
        return 0;
    if (text) {
        struct place at = find(text, section, key);
        if (at.has_key) {
            value = text + at.value_start;
            length = at.value_end - at.value_start;
        }
    }
    if (length > (size_t)size - 1)
        length = size - 1;
    memcpy(buffer, value, length);
    buffer[length] = '\0';
    free(text);
    return (int)length;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char *text = read_file(file), *path = unix_path(file);
    const char *old = text ? text : "";
    struct place at = find(old, section, key);
    size_t head, tail;
    FILE *f = fopen(path, "wb");
    int written = 0;
    free(path);
    if (f) {
        if (at.has_key) {
            head = at.line_start;
            tail = at.line_end;
        } else {
            head = tail = at.in_file ? at.section_end : strlen(old);
        }
        fwrite(old, 1, head, f);
        if (head > 0 && old[head - 1] != '\n')
            fputc('\n', f);
        if (!at.in_file)
            fprintf(f, "[%s]\n", section);
        fprintf(f, "%s=%s\n", key, value ? value : "");
        fputs(old + tail, f);
        written = fclose(f) == 0;
    }
    free(text);
    return written;
}

int ShellExecuteA(int hwnd, const char *operation, const char *file, const char *parameters,
                  const char *directory, int show)
{
    char *path = unix_path(file), buffer[4096];
    FILE *f = fopen(path, "rb");
    size_t n;
    if (!f) {
        free(path);
        return SE_ERR_FNF;
    }
    printf("%s\n", path);
    while ((n = fread(buffer, 1, sizeof buffer, f)) > 0)
        fwrite(buffer, 1, n, stdout);
    fflush(stdout);
    fclose(f);
    free(path);
    return SE_FILE_OPENED;
}
