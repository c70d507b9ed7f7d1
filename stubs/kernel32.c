/* Stand-in for Windows' kernel32.dll, which is not to be had here: the two INI functions that
   FileINI declares, GetPrivateProfileString and WritePrivateProfileString, doing the real work
   on the INI file. Built into libkernel32.so and preloaded (LD_PRELOAD), because Mono looks up
   kernel32.dll among the symbols already loaded in the process. */
#define _GNU_SOURCE
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* The program builds its paths with "\". */
static char *unix_path(const char *name)
{
    char *path = strdup(name), *c;
    for (c = path; *c; c++)
        if (*c == '\\')
            *c = '/';
    return path;
}

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s))
        s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1]))
        *--end = '\0';
    return s;
}

/* Is line a "[name]" header? *found tells whether it is the section asked for. */
static int is_section(const char *line, const char *section, int *found)
{
    char copy[4096], *s = copy, *close;
    snprintf(copy, sizeof copy, "%s", line);
    s = trim(s);
    if (*s != '[' || !(close = strchr(s, ']')))
        return 0;
    *close = '\0';
    *found = strcasecmp(trim(s + 1), section) == 0;
    return 1;
}

/* Is line "key=value" for this key? The value, trimmed, goes to value. */
static int is_key(const char *line, const char *key, char *value, size_t size)
{
    char copy[4096], *equal;
    snprintf(copy, sizeof copy, "%s", line);
    if (!(equal = strchr(copy, '=')))
        return 0;
    *equal = '\0';
    if (strcasecmp(trim(copy), key) != 0)
        return 0;
    snprintf(value, size, "%s", trim(equal + 1));
    return 1;
}

int GetPrivateProfileString(const char *section, const char *key, const char *deflt,
                            char *buffer, int size, const char *file)
{
    char line[4096], value[4096];
    char *path = unix_path(file);
    FILE *in = fopen(path, "r");
    int in_section = 0, found = 0;

    snprintf(value, sizeof value, "%s", deflt ? deflt : "");
    while (in && !found && fgets(line, sizeof line, in))
        if (!is_section(line, section, &in_section) && in_section)
            found = is_key(line, key, value, sizeof value);
    if (in)
        fclose(in);
    free(path);
    if (size <= 0)
        return 0;
    snprintf(buffer, size, "%s", value);
    return (int)strlen(buffer);
}

int WritePrivateProfileString(const char *section, const char *key, const char *value,
                              const char *file)
{
    char line[4096], old[4096], *text = NULL;
    size_t length = 0;
    char *path = unix_path(file);
    FILE *in = fopen(path, "r"), *out = open_memstream(&text, &length), *save;
    int in_section = 0, was_section = 0, seen = 0, done = 0, ok = 0;

    while (in && fgets(line, sizeof line - 1, in)) {
        size_t n = strlen(line);
        if (n && line[n - 1] != '\n')
            strcat(line, "\n");
        was_section = in_section;
        if (is_section(line, section, &in_section)) {
            if (was_section && !done) {          /* end of the section: add the key there */
                fprintf(out, "%s=%s\n", key, value);
                done = 1;
            }
            seen |= in_section;
        } else if (in_section && !done && is_key(line, key, old, sizeof old)) {
            fprintf(out, "%s=%s\n", key, value);  /* replace the key's line */
            done = 1;
            continue;
        }
        fputs(line, out);
    }
    if (!done && !seen)
        fprintf(out, "[%s]\n", section);
    if (!done)
        fprintf(out, "%s=%s\n", key, value);
    if (in)
        fclose(in);
    fclose(out);
    if ((save = fopen(path, "w"))) {
        ok = fwrite(text, 1, length, save) == length;
        ok = (fclose(save) == 0) && ok;
    }
    free(text);
    free(path);
    return ok;
}
