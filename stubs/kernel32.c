/*
 * Stand-in for the three INI file functions of Windows' kernel32.dll that LogFileModule calls
 * (GetPrivateProfileStringA, WritePrivateProfileStringA, WritePrivateProfileSectionA). Mono
 * loads it as libkernel32.so for `Lib "kernel32"`. Windows' rules: section and key names are
 * case-insensitive, a write creates the file, section or key and keeps the rest of the file, a
 * read copies at most size-1 characters and returns the count, a missing key gives the default.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* The file's path with Windows' separator '\\' taken as '/'. */
static const char *unix_path(const char *file, char *out, size_t n)
{
    size_t i;
    for (i = 0; file[i] && i < n - 1; i++) out[i] = file[i] == '\\' ? '/' : file[i];
    out[i] = 0;
    return out;
}

/* The file as lines; each line a malloc'd string without its line end. */
typedef struct { char **line; int count; } ini_t;

static void ini_load(ini_t *ini, const char *file)
{
    char buf[4096];
    FILE *f = fopen(unix_path(file, buf, sizeof buf), "r");
    ini->line = NULL;
    ini->count = 0;
    if (!f) return;
    while (fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = 0;
        ini->line = realloc(ini->line, (ini->count + 1) * sizeof(char *));
        ini->line[ini->count++] = strdup(buf);
    }
    fclose(f);
}

static int ini_save(ini_t *ini, const char *file)
{
    char path[4096];
    FILE *f = fopen(unix_path(file, path, sizeof path), "w");
    int i;
    if (!f) return 0;
    for (i = 0; i < ini->count; i++) fprintf(f, "%s\r\n", ini->line[i]);
    return fclose(f) == 0;
}

static void ini_free(ini_t *ini)
{
    int i;
    for (i = 0; i < ini->count; i++) free(ini->line[i]);
    free(ini->line);
}

static void ini_insert(ini_t *ini, int at, const char *text)
{
    ini->line = realloc(ini->line, (ini->count + 1) * sizeof(char *));
    memmove(ini->line + at + 1, ini->line + at, (ini->count - at) * sizeof(char *));
    ini->line[at] = strdup(text);
    ini->count++;
}

static void ini_remove(ini_t *ini, int at)
{
    free(ini->line[at]);
    memmove(ini->line + at, ini->line + at + 1, (ini->count - at - 1) * sizeof(char *));
    ini->count--;
}

/* Copies s without its leading and trailing blanks into out (of size n). */
static void trim(const char *s, size_t len, char *out, size_t n)
{
    while (len && isspace((unsigned char)*s)) { s++; len--; }
    while (len && isspace((unsigned char)s[len - 1])) len--;
    if (len >= n) len = n - 1;
    memcpy(out, s, len);
    out[len] = 0;
}

/* The index of the line "[section]", or -1. */
static int find_section(ini_t *ini, const char *section)
{
    char name[1024];
    int i;
    for (i = 0; i < ini->count; i++) {
        char *p = ini->line[i], *end;
        while (isspace((unsigned char)*p)) p++;
        if (*p != '[' || !(end = strchr(p, ']'))) continue;
        trim(p + 1, end - p - 1, name, sizeof name);
        if (strcasecmp(name, section) == 0) return i;
    }
    return -1;
}

/* The end of the section starting at line sec: the next section's line or the file's end. */
static int section_end(ini_t *ini, int sec)
{
    int i;
    for (i = sec + 1; i < ini->count; i++) {
        const char *p = ini->line[i];
        while (isspace((unsigned char)*p)) p++;
        if (*p == '[') return i;
    }
    return ini->count;
}

/* The index of the key's line in the section starting at sec, or -1; value gets its value. */
static int find_key(ini_t *ini, int sec, const char *key, char *value, size_t n)
{
    char name[1024];
    int i, end = section_end(ini, sec);
    for (i = sec + 1; i < end; i++) {
        char *eq = strchr(ini->line[i], '=');
        if (!eq) continue;
        trim(ini->line[i], eq - ini->line[i], name, sizeof name);
        if (strcasecmp(name, key) == 0) {
            if (value) trim(eq + 1, strlen(eq + 1), value, n);
            return i;
        }
    }
    return -1;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buffer, int size, const char *file)
{
    ini_t ini;
    char value[4096];
    int sec, len;
    if (!buffer || size <= 0) return 0;
    trim(def ? def : "", def ? strlen(def) : 0, value, sizeof value);
    ini_load(&ini, file);
    if (section && key && (sec = find_section(&ini, section)) >= 0)
        find_key(&ini, sec, key, value, sizeof value);
    ini_free(&ini);
    len = strlen(value);
    if (len > size - 1) len = size - 1;
    memcpy(buffer, value, len);
    buffer[len] = 0;
    return len;
}

/* A NULL key removes the section, a NULL value removes the key. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    ini_t ini;
    char line[4096];
    int sec, at, ok;
    if (!section || !file) return 0;
    ini_load(&ini, file);
    sec = find_section(&ini, section);
    if (!key) {
        if (sec >= 0) {
            at = section_end(&ini, sec);
            while (at-- > sec) ini_remove(&ini, at);
        }
    } else if (sec < 0) {
        if (value) {
            snprintf(line, sizeof line, "[%s]", section);
            ini_insert(&ini, ini.count, line);
            snprintf(line, sizeof line, "%s=%s", key, value);
            ini_insert(&ini, ini.count, line);
        }
    } else if ((at = find_key(&ini, sec, key, NULL, 0)) >= 0) {
        ini_remove(&ini, at);
        if (value) {
            snprintf(line, sizeof line, "%s=%s", key, value);
            ini_insert(&ini, at, line);
        }
    } else if (value) {
        /* After the section's last non-blank line. */
        at = section_end(&ini, sec);
        while (at > sec + 1 && ini.line[at - 1][strspn(ini.line[at - 1], " \t")] == 0) at--;
        snprintf(line, sizeof line, "%s=%s", key, value);
        ini_insert(&ini, at, line);
    }
    ok = ini_save(&ini, file);
    ini_free(&ini);
    return ok;
}

/* pairs: "key=value" strings, each ended by a NUL, the list by a second NUL. */
int WritePrivateProfileSectionA(const char *section, const char *pairs, const char *file)
{
    ini_t ini;
    char line[4096];
    int sec, at, ok;
    if (!section || !file) return 0;
    ini_load(&ini, file);
    sec = find_section(&ini, section);
    if (sec < 0) {
        snprintf(line, sizeof line, "[%s]", section);
        ini_insert(&ini, ini.count, line);
        sec = ini.count - 1;
    }
    at = section_end(&ini, sec);
    while (--at > sec) ini_remove(&ini, at);
    at = sec + 1;
    for (; pairs && *pairs; pairs += strlen(pairs) + 1) ini_insert(&ini, at++, pairs);
    ok = ini_save(&ini, file);
    ini_free(&ini);
    return ok;
}
