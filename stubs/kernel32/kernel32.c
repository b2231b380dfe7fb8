/*
 * Stand-in for the Windows kernel32.dll private-profile (INI file) functions that ALTEREL
 * declares: GetPrivateProfileStringA, WritePrivateProfileStringA (ALTEREL also declares it as
 * DeletePrivateProfileSection, called with a NULL key and value), GetPrivateProfileSectionA and
 * GetPrivateProfileSectionNamesA. Built as libkernel32.so by kernel32.targets; ALTEREL.dll.config
 * maps kernel32.dll to it under Mono.
 *
 * Behaviour, as the Windows functions and ALTEREL's callers (ALTEREL.IniAndReporting.vb) have it:
 * - Lines "[section]" and "key=value"; section and key names are compared without case (ASCII),
 *   names and values are trimmed of blanks and tabs, lines starting with ';' and lines before the
 *   first section are ignored; the first matching section and key count. A UTF-8 byte order
 *   mark at the start of the file (as .NET writers put there) is skipped and kept.
 * - GetPrivateProfileString strips one pair of matching quotes (" or ') around the whole value;
 *   a missing key gives the default (NULL = ""), with its trailing blanks removed; a line without
 *   '=' is a key with an empty value. A NULL section (key) gives the list of sections (keys).
 * - WritePrivateProfileString creates the file on the first write (not its folder), keeps the
 *   spelling of an existing key, adds a new key after the last line of its section and a new
 *   section at the end; a NULL key deletes the section, a NULL value deletes the key. The file
 *   is written back with CR LF line ends. Returns 1 on success, 0 when the file cannot be written.
 * - Lists (section contents, section names) are NUL-separated with one closing NUL; an empty list
 *   is a single NUL; the rest of the caller's buffer is left untouched. The return value counts
 *   the bytes written without the closing NUL; when the buffer is too small the last entry is
 *   cut, two NULs end the buffer and the return is nSize - 2.
 * - Text is passed on byte for byte (Mono hands "ANSI" strings over as UTF-8). The one count that
 *   a caller uses as a length of the .NET string, GetPrivateProfileString's, counts characters;
 *   no UTF-8 sequence is ever cut in two.
 * - File names: backslashes become slashes, and a path that does not exist as written is looked up
 *   part by part without case (as MONO_IOMAP=all does for managed code). A relative name, also a
 *   bare one, is taken from the current directory (Windows would use its own folder for a bare
 *   name; ALTEREL's names all carry a folder or ".\").
 */
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>

#define EXPORT __attribute__((visibility("default")))

typedef struct { char *text; size_t len; } Line;
typedef struct { Line *lines; size_t n, cap; char *data; int bom; } Ini;
typedef struct { const char *text; size_t len; } Item;

enum { L_BLANK, L_COMMENT, L_SECTION, L_KEY };

/* ---- file names ---- */

static int exists(const char *p) { struct stat st; return lstat(p, &st) == 0; }

static char *resolve_path(const char *in)
{
    size_t len = strlen(in), i;
    char *p = strdup(in), *out, *comp, *save = NULL;
    for (i = 0; i < len; i++) if (p[i] == '\\') p[i] = '/';
    if (exists(p) || len == 0) return p;
    out = calloc(len + 2, 1);
    if (p[0] == '/') strcpy(out, "/");
    for (comp = strtok_r(p, "/", &save); comp; comp = strtok_r(NULL, "/", &save)) {
        size_t base = strlen(out);
        strcat(out, comp);
        if (!exists(out) && strcmp(comp, ".") && strcmp(comp, "..")) {
            DIR *d;
            out[base] = 0;
            d = opendir(base ? out : ".");
            if (d) {
                struct dirent *e;
                while ((e = readdir(d)) != NULL)
                    if (strlen(e->d_name) == strlen(comp) && strcasecmp(e->d_name, comp) == 0) {
                        memcpy(comp, e->d_name, strlen(comp));
                        break;
                    }
                closedir(d);
            }
            strcat(out, comp);
        }
        strcat(out, "/");
    }
    if (len && in[len - 1] != '/' && in[len - 1] != '\\') out[strlen(out) - 1] = 0;
    free(p);
    return out;
}

/* ---- reading and writing the file ---- */

static void add_line(Ini *ini, char *text, size_t len)
{
    if (ini->n == ini->cap) {
        ini->cap = ini->cap ? ini->cap * 2 : 64;
        ini->lines = realloc(ini->lines, ini->cap * sizeof(Line));
    }
    ini->lines[ini->n].text = text;
    ini->lines[ini->n].len = len;
    ini->n++;
}

/* Returns 1 when the file was read, 0 when it does not exist or cannot be read. */
static int load(Ini *ini, const char *path)
{
    struct stat st;
    FILE *f;
    long size;
    size_t start = 0, i;
    memset(ini, 0, sizeof(*ini));
    if (stat(path, &st) != 0 || !S_ISREG(st.st_mode) || !(f = fopen(path, "rb"))) return 0;
    fseek(f, 0, SEEK_END);
    size = ftell(f);
    fseek(f, 0, SEEK_SET);
    ini->data = malloc(size > 0 ? size : 1);
    if (size > 0 && fread(ini->data, 1, size, f) != (size_t)size) size = 0;
    fclose(f);
    if (size >= 3 && memcmp(ini->data, "\xEF\xBB\xBF", 3) == 0) { ini->bom = 1; start = 3; }
    for (i = start; i < (size_t)size; i++)
        if (ini->data[i] == '\n') {
            size_t end = i;
            if (end > start && ini->data[end - 1] == '\r') end--;
            add_line(ini, ini->data + start, end - start);
            start = i + 1;
        }
    if (start < (size_t)size) add_line(ini, ini->data + start, size - start);
    return 1;
}

static int save(Ini *ini, const char *path)
{
    FILE *f = fopen(path, "wb");
    size_t i;
    int ok;
    if (!f) return 0;
    if (ini->bom) fwrite("\xEF\xBB\xBF", 1, 3, f);
    for (i = 0; i < ini->n; i++) {
        fwrite(ini->lines[i].text, 1, ini->lines[i].len, f);
        fwrite("\r\n", 1, 2, f);
    }
    ok = !ferror(f);
    return fclose(f) == 0 && ok;
}

static void release(Ini *ini) { free(ini->lines); free(ini->data); }

static void remove_lines(Ini *ini, size_t from, size_t to)
{
    memmove(ini->lines + from, ini->lines + to, (ini->n - to) * sizeof(Line));
    ini->n -= to - from;
}

static void insert_line(Ini *ini, size_t at, char *text)
{
    add_line(ini, text, strlen(text));
    memmove(ini->lines + at + 1, ini->lines + at, (ini->n - 1 - at) * sizeof(Line));
    ini->lines[at].text = text;
    ini->lines[at].len = strlen(text);
}

/* ---- parsing ---- */

static int blank(char c) { return c == ' ' || c == '\t' || c == '\r'; }

static void trim(const char **s, size_t *len)
{
    while (*len && blank(**s)) { (*s)++; (*len)--; }
    while (*len && blank((*s)[*len - 1])) (*len)--;
}

/* Classifies a line; for a section gives its name, for a key its name and value (value NULL
 * when the line has no '='). */
static int parse(const Line *l, Item *name, Item *value)
{
    const char *s = l->text, *eq;
    size_t len = l->len;
    trim(&s, &len);
    value->text = NULL;
    value->len = 0;
    if (len == 0) return L_BLANK;
    if (*s == ';') return L_COMMENT;
    if (*s == '[') {
        const char *close = memchr(s, ']', len);
        name->text = s + 1;
        name->len = (close ? (size_t)(close - s) : len) - 1;
        trim(&name->text, &name->len);
        return L_SECTION;
    }
    eq = memchr(s, '=', len);
    name->text = s;
    name->len = eq ? (size_t)(eq - s) : len;
    trim(&name->text, &name->len);
    if (eq) {
        value->text = eq + 1;
        value->len = len - (size_t)(eq + 1 - s);
        trim(&value->text, &value->len);
    }
    return L_KEY;
}

static int same_name(Item a, Item b)
{
    return a.len == b.len && strncasecmp(a.text, b.text, a.len) == 0;
}

static Item trimmed(const char *s)
{
    Item it = { s, strlen(s) };
    trim(&it.text, &it.len);
    return it;
}

/* Index of the header of the first section named sec at or after line from, or -1. */
static long find_section(const Ini *ini, Item sec, size_t from)
{
    Item name, value;
    size_t i;
    for (i = from; i < ini->n; i++)
        if (parse(&ini->lines[i], &name, &value) == L_SECTION && same_name(name, sec)) return (long)i;
    return -1;
}

/* Index of the line after the section whose header is at hdr. */
static size_t section_end(const Ini *ini, size_t hdr)
{
    Item name, value;
    size_t i;
    for (i = hdr + 1; i < ini->n; i++)
        if (parse(&ini->lines[i], &name, &value) == L_SECTION) break;
    return i;
}

static long find_key(const Ini *ini, size_t hdr, Item key, Item *value)
{
    Item name;
    size_t i, end = section_end(ini, hdr);
    for (i = hdr + 1; i < end; i++)
        if (parse(&ini->lines[i], &name, value) == L_KEY && same_name(name, key)) return (long)i;
    return -1;
}

/* ---- output ---- */

/* Largest length <= n that does not end inside a UTF-8 sequence of s. */
static size_t utf8_cut(const char *s, size_t n)
{
    while (n > 0 && ((unsigned char)s[n] & 0xC0) == 0x80) n--;
    return n;
}

static int utf8_chars(const char *s, size_t n)
{
    int c = 0;
    size_t i;
    for (i = 0; i < n; i++) if (((unsigned char)s[i] & 0xC0) != 0x80) c++;
    return c;
}

/* Writes the items, each ended by a NUL, and one closing NUL (see the header). */
static int put_list(char *buf, size_t size, const Item *items, size_t n)
{
    size_t pos = 0, i;
    if (size < 2) { if (size) buf[0] = 0; return 0; }
    for (i = 0; i < n; i++) {
        if (pos + items[i].len + 2 > size) {
            size_t room = size - 2 > pos ? utf8_cut(items[i].text, size - 2 - pos) : 0;
            memcpy(buf + pos, items[i].text, room);
            memset(buf + pos + room, 0, size - pos - room);
            return (int)size - 2;
        }
        memcpy(buf + pos, items[i].text, items[i].len);
        pos += items[i].len;
        buf[pos++] = 0;
    }
    buf[pos] = 0;
    return (int)pos;
}

/* Names of all sections (sec == NULL) or of all keys of section sec. */
static int put_names(const char *sec, char *buf, size_t size, const char *file)
{
    Ini ini;
    Item name, value, *items;
    size_t i, n = 0, from = 0, to;
    char *path = resolve_path(file);
    int ret;
    load(&ini, path);
    free(path);
    to = ini.n;
    if (sec) {
        long hdr = find_section(&ini, trimmed(sec), 0);
        if (hdr < 0) to = 0; else { from = hdr + 1; to = section_end(&ini, hdr); }
    }
    items = malloc((ini.n + 1) * sizeof(Item));
    for (i = from; i < to; i++)
        if (parse(&ini.lines[i], &name, &value) == (sec ? L_KEY : L_SECTION)) items[n++] = name;
    ret = put_list(buf, size, items, n);
    free(items);
    release(&ini);
    return ret;
}

/* ---- the exported functions ---- */

EXPORT int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                                    char *buf, int size, const char *file)
{
    Ini ini;
    Item value = { "", 0 };
    int found = 0;
    size_t n;
    char *path;
    if (!buf || size <= 0) return 0;
    if (!app || !key) return put_names(app, buf, (size_t)size, file ? file : "");
    path = resolve_path(file ? file : "");
    load(&ini, path);
    free(path);
    {
        long hdr = find_section(&ini, trimmed(app), 0);
        Item v;
        if (hdr >= 0 && find_key(&ini, (size_t)hdr, trimmed(key), &v) >= 0) {
            found = 1;
            if (v.text) value = v;
            if (value.len >= 2 && (value.text[0] == '"' || value.text[0] == '\'')
                && value.text[value.len - 1] == value.text[0]) {
                value.text++;
                value.len -= 2;
            }
        }
    }
    if (!found && def) {
        value.text = def;
        value.len = strlen(def);
        while (value.len && value.text[value.len - 1] == ' ') value.len--;
    }
    n = value.len < (size_t)size - 1 ? value.len : utf8_cut(value.text, (size_t)size - 1);
    memcpy(buf, value.text, n);
    buf[n] = 0;
    release(&ini);
    return utf8_chars(buf, n);
}

EXPORT int GetPrivateProfileSectionA(const char *app, char *buf, int size, const char *file)
{
    Ini ini;
    Item name, value, *items;
    size_t i, n = 0;
    long hdr;
    int ret;
    char *path;
    if (!buf || size <= 0) return 0;
    path = resolve_path(file ? file : "");
    load(&ini, path);
    free(path);
    items = malloc((ini.n + 1) * sizeof(Item));
    hdr = app ? find_section(&ini, trimmed(app), 0) : -1;
    if (hdr >= 0) {
        size_t end = section_end(&ini, (size_t)hdr);
        for (i = (size_t)hdr + 1; i < end; i++) {
            if (parse(&ini.lines[i], &name, &value) != L_KEY) continue;
            /* "key=value" with both parts trimmed, rebuilt in place in the line's own text */
            if (value.text) {
                char *t = ini.lines[i].text;
                memmove(t, name.text, name.len);
                t[name.len] = '=';
                memmove(t + name.len + 1, value.text, value.len);
                name.text = t;
                name.len += 1 + value.len;
            }
            items[n++] = name;
        }
    }
    ret = put_list(buf, (size_t)size, items, n);
    free(items);
    release(&ini);
    return ret;
}

EXPORT int GetPrivateProfileSectionNamesA(char *buf, int size, const char *file)
{
    if (!buf || size <= 0) return 0;
    return put_names(NULL, buf, (size_t)size, file ? file : "");
}

EXPORT int WritePrivateProfileStringA(const char *app, const char *key, const char *val,
                                      const char *file)
{
    Ini ini;
    Item sec, k, v;
    long hdr;
    int changed = 0, ok = 1, had_file;
    char *path, *line = NULL, *head = NULL;
    if (!app || !file) return 0;
    path = resolve_path(file);
    had_file = load(&ini, path);
    sec = trimmed(app);
    hdr = find_section(&ini, sec, 0);
    if (!key) {                                   /* delete the section */
        while (hdr >= 0) {
            remove_lines(&ini, (size_t)hdr, section_end(&ini, (size_t)hdr));
            changed = 1;
            hdr = find_section(&ini, sec, (size_t)hdr);
        }
    } else if (!val) {                            /* delete the key */
        long at = hdr >= 0 ? find_key(&ini, (size_t)hdr, trimmed(key), &v) : -1;
        if (at >= 0) { remove_lines(&ini, (size_t)at, (size_t)at + 1); changed = 1; }
    } else {                                      /* set the key */
        long at;
        k = trimmed(key);
        if (hdr < 0) {
            head = malloc(sec.len + 3);
            sprintf(head, "[%.*s]", (int)sec.len, sec.text);
            insert_line(&ini, ini.n, head);
            hdr = (long)ini.n - 1;
            at = -1;
        } else {
            at = find_key(&ini, (size_t)hdr, k, &v);
        }
        if (at >= 0) {                            /* keep the key as the file spells it */
            Item name;
            parse(&ini.lines[at], &name, &v);
            k = name;
        }
        line = malloc(k.len + strlen(val) + 2);
        sprintf(line, "%.*s=%s", (int)k.len, k.text, val);
        if (at >= 0) {
            ini.lines[at].text = line;
            ini.lines[at].len = strlen(line);
        } else {
            size_t end = section_end(&ini, (size_t)hdr), last = (size_t)hdr;
            size_t i;
            Item name;
            for (i = (size_t)hdr + 1; i < end; i++)
                if (parse(&ini.lines[i], &name, &v) != L_BLANK) last = i;
            insert_line(&ini, last + 1, line);
        }
        changed = 1;
    }
    if (changed && (had_file || (key && val))) ok = save(&ini, path);
    release(&ini);
    free(head);
    free(line);
    free(path);
    return ok;
}
