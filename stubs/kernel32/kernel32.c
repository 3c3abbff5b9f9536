/* Stand-in for the two ini functions of Windows' kernel32.dll that IniFile and IniFileForUpdate
 * call. Sections and keys match without regard to case; a null key deletes the section, a null
 * value deletes the key, a missing key copies the default, and the count copied is returned. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAX_LINES 4096
#define LINE_SIZE 1024

static char lines[MAX_LINES][LINE_SIZE];
static int count;

static char *trim(char *text)
{
    char *end;
    while (isspace((unsigned char)*text)) text++;
    end = text + strlen(text);
    while (end > text && isspace((unsigned char)end[-1])) *--end = '\0';
    return text;
}

static void load(const char *file)
{
    FILE *in = fopen(file, "r");
    count = 0;
    if (in == NULL) return;
    while (count < MAX_LINES && fgets(lines[count], LINE_SIZE, in) != NULL) {
        lines[count][strcspn(lines[count], "\r\n")] = '\0';
        count++;
    }
    fclose(in);
}

/* The line of the section's header, or -1. */
static int find_section(const char *section)
{
    char copy[LINE_SIZE];
    int i;
    for (i = 0; i < count; i++) {
        char *text;
        strcpy(copy, lines[i]);
        text = trim(copy);
        if (text[0] == '[' && text[strlen(text) - 1] == ']') {
            text[strlen(text) - 1] = '\0';
            if (strcasecmp(trim(text + 1), section) == 0) return i;
        }
    }
    return -1;
}

/* The line after the section's last line. */
static int section_end(int header)
{
    int i;
    for (i = header + 1; i < count; i++) {
        char copy[LINE_SIZE];
        strcpy(copy, lines[i]);
        if (trim(copy)[0] == '[') break;
    }
    return i;
}

/* The line of the key within the section, or -1; value gets what follows '='. */
static int find_key(int header, const char *key, char *value)
{
    int i, end = section_end(header);
    for (i = header + 1; i < end; i++) {
        char copy[LINE_SIZE];
        char *equal;
        strcpy(copy, lines[i]);
        equal = strchr(copy, '=');
        if (equal == NULL) continue;
        *equal = '\0';
        if (strcasecmp(trim(copy), key) == 0) {
            if (value != NULL) strcpy(value, trim(equal + 1));
            return i;
        }
    }
    return -1;
}

static void remove_lines(int from, int to)
{
    memmove(lines[from], lines[to], (size_t)(count - to) * LINE_SIZE);
    count -= to - from;
}

static void insert_line(int at, const char *text)
{
    if (count >= MAX_LINES) return;
    memmove(lines[at + 1], lines[at], (size_t)(count - at) * LINE_SIZE);
    snprintf(lines[at], LINE_SIZE, "%s", text);
    count++;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buffer, int size, const char *file)
{
    char value[LINE_SIZE];
    const char *result = def != NULL ? def : "";
    int header, length;
    if (buffer == NULL || size <= 0) return 0;
    load(file);
    header = section != NULL && key != NULL ? find_section(section) : -1;
    if (header >= 0 && find_key(header, key, value) >= 0) result = value;
    length = (int)strlen(result);
    if (length > size - 1) length = size - 1;
    memcpy(buffer, result, (size_t)length);
    buffer[length] = '\0';
    return length;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char line[LINE_SIZE];
    FILE *out;
    int header, i;
    if (section == NULL) return 0;
    load(file);
    header = find_section(section);
    if (key == NULL) {
        if (header >= 0) remove_lines(header, section_end(header));
    } else if (value == NULL) {
        if (header >= 0 && (i = find_key(header, key, NULL)) >= 0) remove_lines(i, i + 1);
    } else {
        if (header < 0) {
            snprintf(line, LINE_SIZE, "[%s]", section);
            insert_line(count, line);
            header = count - 1;
        }
        snprintf(line, LINE_SIZE, "%s=%s", key, value);
        if ((i = find_key(header, key, NULL)) >= 0)
            snprintf(lines[i], LINE_SIZE, "%s", line);
        else
            insert_line(section_end(header), line);
    }
    out = fopen(file, "w");
    if (out == NULL) return 0;
    for (i = 0; i < count; i++) fprintf(out, "%s\r\n", lines[i]);
    return fclose(out) == 0;
}
