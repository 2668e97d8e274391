/* Stand-in for kernel32.dll's private-profile (INI file) calls, which only Windows has:
 * GetPrivateProfileStringA, GetPrivateProfileIntA and WritePrivateProfileStringA, as their
 * callers use them. Sections and keys match without regard to case, with the blanks around
 * them trimmed; backslashes in the file path are read as '/'. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAX_LINES 4096
#define LINE_LEN 1024

typedef struct {
    char *text[MAX_LINES];
    int count;
} IniLines;

static void unix_path(const char *path, char *out, size_t size) {
    snprintf(out, size, "%s", path);
    for (char *p = out; *p; p++)
        if (*p == '\\') *p = '/';
}

/* Reads the file's lines, without their line ends; a missing file gives no lines. */
static void read_lines(const char *path, IniLines *ini) {
    char name[4096], line[LINE_LEN];
    ini->count = 0;
    unix_path(path, name, sizeof name);
    FILE *f = fopen(name, "r");
    if (!f) return;
    while (ini->count < MAX_LINES && fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        ini->text[ini->count++] = strdup(line);
    }
    fclose(f);
}

static void free_lines(IniLines *ini) {
    for (int i = 0; i < ini->count; i++) free(ini->text[i]);
    ini->count = 0;
}

/* Copies s without its leading and trailing blanks into out. */
static void trimmed(const char *s, size_t len, char *out, size_t size) {
    while (len > 0 && isspace((unsigned char)*s)) s++, len--;
    while (len > 0 && isspace((unsigned char)s[len - 1])) len--;
    if (len >= size) len = size - 1;
    memcpy(out, s, len);
    out[len] = 0;
}

/* The section name of a "[name]" line into out, or 0 when the line is no section header. */
static int section_of(const char *line, char *out, size_t size) {
    while (isspace((unsigned char)*line)) line++;
    const char *end = strchr(line, ']');
    if (*line != '[' || !end) return 0;
    trimmed(line + 1, end - line - 1, out, size);
    return 1;
}

/* Index of the line that holds key in section, or -1; *section_line gets the header's index
 * (or -1) and *section_end the index after the section's last non-blank line. */
static int find_key(IniLines *ini, const char *section_arg, const char *key_arg, int *section_line, int *section_end) {
    char name[LINE_LEN], section[LINE_LEN], key[LINE_LEN];
    int in_section = 0;
    trimmed(section_arg, strlen(section_arg), section, sizeof section);
    trimmed(key_arg, strlen(key_arg), key, sizeof key);
    *section_line = -1;
    *section_end = -1;
    for (int i = 0; i < ini->count; i++) {
        if (section_of(ini->text[i], name, sizeof name)) {
            if (in_section) return -1;
            in_section = strcasecmp(name, section) == 0;
            if (in_section) *section_line = *section_end = i + 1;
            continue;
        }
        if (!in_section) continue;
        char *eq = strchr(ini->text[i], '=');
        if (eq) {
            trimmed(ini->text[i], eq - ini->text[i], name, sizeof name);
            if (strcasecmp(name, key) == 0) return i;
        }
        trimmed(ini->text[i], strlen(ini->text[i]), name, sizeof name);
        if (*name) *section_end = i + 1;
    }
    return -1;
}

/* The trimmed value of key in section into value; 0 when the key is absent. */
static int lookup(const char *section, const char *key, const char *file, char *value, size_t size) {
    IniLines ini;
    int header, end;
    read_lines(file, &ini);
    int at = (section && key) ? find_key(&ini, section, key, &header, &end) : -1;
    if (at >= 0) {
        char *eq = strchr(ini.text[at], '=');
        trimmed(eq + 1, strlen(eq + 1), value, size);
    }
    free_lines(&ini);
    return at >= 0;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *returned, int size, const char *file) {
    char value[LINE_LEN];
    if (size <= 0) return 0;
    if (!lookup(section, key, file, value, sizeof value))
        snprintf(value, sizeof value, "%s", def ? def : "");
    int count = (int)strlen(value);
    if (count > size - 1) count = size - 1;
    memcpy(returned, value, count);
    returned[count] = 0;
    return count;
}

/* The value's leading integer; the default when the key is absent. */
unsigned int GetPrivateProfileIntA(const char *section, const char *key, int def, const char *file) {
    char value[LINE_LEN];
    if (!lookup(section, key, file, value, sizeof value)) return (unsigned int)def;
    return (unsigned int)strtol(value, NULL, 10);
}

/* Creates the file, section or key, or replaces the value. With no section (a flush) it does
 * nothing and succeeds. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file) {
    IniLines ini;
    char line[LINE_LEN], name[4096], sec[LINE_LEN], k[LINE_LEN];
    int header, end;
    if (!section || !key || !value) return 1;
    trimmed(section, strlen(section), sec, sizeof sec);
    trimmed(key, strlen(key), k, sizeof k);
    read_lines(file, &ini);
    int at = find_key(&ini, section, key, &header, &end);
    snprintf(line, sizeof line, "%s=%s", k, value);
    if (at >= 0) {
        free(ini.text[at]);
        ini.text[at] = strdup(line);
    } else if (ini.count + 2 > MAX_LINES) {
        free_lines(&ini);
        return 0;
    } else {
        if (header < 0) {
            snprintf(name, sizeof name, "[%s]", sec);
            ini.text[ini.count++] = strdup(name);
            end = ini.count;
        }
        memmove(&ini.text[end + 1], &ini.text[end], (ini.count - end) * sizeof(char *));
        ini.text[end] = strdup(line);
        ini.count++;
    }
    unix_path(file, name, sizeof name);
    FILE *f = fopen(name, "w");
    if (f) {
        for (int i = 0; i < ini.count; i++) fprintf(f, "%s\r\n", ini.text[i]);
        fclose(f);
    }
    free_lines(&ini);
    return f != NULL;
}
