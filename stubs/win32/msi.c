/* Stands in for msi.dll (Windows Installer) on Linux, for the MSI-handle custom actions and the host
   that runs them (examples/MsiHost): MsiOpenPackageW opens a session whose properties the host sets
   (CustomActionData above all) and the action reads and sets; records format messages, and
   MsiProcessMessage hands each line to the host's external UI handler (MsiSetExternalUIW), or writes
   it to stderr when none is set. One thread at a time, as custom actions run. Strings are UTF-16. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define ERROR_SUCCESS 0
#define ERROR_INVALID_HANDLE 6
#define ERROR_INVALID_PARAMETER 87
#define ERROR_MORE_DATA 234
#define MAX_HANDLES 256

typedef uint16_t WCHAR;
typedef uintptr_t MSIHANDLE;                    /* declared IntPtr by the callers */
typedef int (*INSTALLUI_HANDLERW)(void *context, uint32_t messageType, const WCHAR *message);

enum { FREE, SESSION, RECORD };
/* A session holds name/value pairs; a record holds its fields (field 0 is the format template). */
typedef struct { int kind, count; WCHAR **names, **values; } OBJECT;

static OBJECT objects[MAX_HANDLES];
static INSTALLUI_HANDLERW ui;
static uint32_t uiFilter;
static void *uiContext;

static size_t wlen(const WCHAR *s) { size_t n = 0; while (s && s[n]) n++; return n; }

static WCHAR *wdup(const WCHAR *s)
{
    size_t n = wlen(s);
    WCHAR *d = malloc((n + 1) * sizeof *d);
    memcpy(d, s ? s : d, n * sizeof *d);
    d[n] = 0;
    return d;
}

static int wequal(const WCHAR *a, const WCHAR *b) { size_t n = wlen(a); return n == wlen(b) && !memcmp(a, b, n * sizeof *a); }

static OBJECT *object(MSIHANDLE h, int kind) { return h && h <= MAX_HANDLES && objects[h - 1].kind == kind ? &objects[h - 1] : NULL; }

static MSIHANDLE create(int kind, int count)
{
    for (MSIHANDLE h = 1; h <= MAX_HANDLES; h++)
        if (objects[h - 1].kind == FREE) {
            objects[h - 1] = (OBJECT){kind, count, calloc(count + 1, sizeof(WCHAR *)), calloc(count + 1, sizeof(WCHAR *))};
            return h;
        }
    return 0;
}

static const WCHAR *lookup(OBJECT *s, const WCHAR *name)
{
    for (int i = 0; i < s->count; i++)
        if (wequal(s->names[i], name)) return s->values[i];
    return NULL;
}

uint32_t MsiSetPropertyW(MSIHANDLE hInstall, const WCHAR *name, const WCHAR *value)
{
    OBJECT *s = object(hInstall, SESSION);
    int i = 0;
    if (!s) return ERROR_INVALID_HANDLE;
    if (!name) return ERROR_INVALID_PARAMETER;
    while (i < s->count && !wequal(s->names[i], name)) i++;
    if (i == s->count) {
        s->names = realloc(s->names, (s->count + 1) * sizeof(WCHAR *));
        s->values = realloc(s->values, (s->count + 1) * sizeof(WCHAR *));
        s->names[s->count++] = wdup(name);
    } else
        free(s->values[i]);
    s->values[i] = wdup(value);
    return ERROR_SUCCESS;
}

/* The package path becomes OriginalDatabase, as Windows Installer sets it; the rest is the host's. */
uint32_t MsiOpenPackageW(const WCHAR *packagePath, MSIHANDLE *hProduct)
{
    static const WCHAR originalDatabase[] = {'O','r','i','g','i','n','a','l','D','a','t','a','b','a','s','e',0};
    if (!hProduct) return ERROR_INVALID_PARAMETER;
    if (!(*hProduct = create(SESSION, 0))) return ERROR_INVALID_HANDLE;
    return MsiSetPropertyW(*hProduct, originalDatabase, packagePath);
}

/* An unset property reads as empty. A buffer of *pcch characters holds the value and its null. */
uint32_t MsiGetPropertyW(MSIHANDLE hInstall, const WCHAR *name, WCHAR *buffer, uint32_t *pcch)
{
    OBJECT *s = object(hInstall, SESSION);
    const WCHAR *value;
    size_t len;
    if (!s) return ERROR_INVALID_HANDLE;
    if (!name || (buffer && !pcch)) return ERROR_INVALID_PARAMETER;
    value = lookup(s, name);
    len = wlen(value);
    if (!pcch) return ERROR_SUCCESS;
    if (buffer && *pcch > 0) {
        size_t n = len < *pcch ? len : *pcch - 1;
        memcpy(buffer, value ? value : buffer, n * sizeof *buffer);
        buffer[n] = 0;
    }
    uint32_t ret = buffer && len >= *pcch ? ERROR_MORE_DATA : ERROR_SUCCESS;
    *pcch = (uint32_t)len;
    return ret;
}

/* The installer's language: the ProductLanguage property, 0 when unknown. */
uint16_t MsiGetLanguage(MSIHANDLE hInstall)
{
    static const WCHAR productLanguage[] = {'P','r','o','d','u','c','t','L','a','n','g','u','a','g','e',0};
    OBJECT *s = object(hInstall, SESSION);
    const WCHAR *value = s ? lookup(s, productLanguage) : NULL;
    uint16_t lang = 0;
    while (value && *value >= '0' && *value <= '9') lang = lang * 10 + (*value++ - '0');
    return lang;
}

MSIHANDLE MsiCreateRecord(uint32_t cParams) { return cParams < 65536 ? create(RECORD, (int)cParams + 1) : 0; }

uint32_t MsiRecordSetStringW(MSIHANDLE hRecord, uint32_t field, const WCHAR *value)
{
    OBJECT *r = object(hRecord, RECORD);
    if (!r) return ERROR_INVALID_HANDLE;
    if (field >= (uint32_t)r->count) return ERROR_INVALID_PARAMETER;
    free(r->values[field]);
    r->values[field] = wdup(value);
    return ERROR_SUCCESS;
}

uint32_t MsiCloseHandle(MSIHANDLE h)
{
    OBJECT *o = h && h <= MAX_HANDLES ? &objects[h - 1] : NULL;
    if (!o || o->kind == FREE) return h ? ERROR_INVALID_HANDLE : ERROR_SUCCESS;
    for (int i = 0; i < o->count; i++) {
        free(o->names[i]);
        free(o->values[i]);
    }
    free(o->names);
    free(o->values);
    o->kind = FREE;
    return ERROR_SUCCESS;
}

INSTALLUI_HANDLERW MsiSetExternalUIW(INSTALLUI_HANDLERW handler, uint32_t messageFilter, void *context)
{
    INSTALLUI_HANDLERW previous = ui;
    ui = handler;
    uiFilter = messageFilter;
    uiContext = context;
    return previous;
}

/* The message is field 0 with each [n] replaced by field n; with text NULL only its length is counted. */
static size_t format(OBJECT *r, WCHAR *text)
{
    size_t n = 0;
    for (const WCHAR *t = r->values[0]; t && *t; t++) {
        int f = 0;
        const WCHAR *e = t + 1;
        while (*e >= '0' && *e <= '9' && f < 65536) f = f * 10 + (*e++ - '0');
        if (*t == '[' && e > t + 1 && *e == ']' && f < r->count) {
            size_t len = wlen(r->values[f]);
            if (text) memcpy(text + n, r->values[f], len * sizeof *text);
            n += len;
            t = e;
        } else if (text)
            text[n++] = *t;
        else
            n++;
    }
    if (text) text[n] = 0;
    return n;
}

int MsiProcessMessage(MSIHANDLE hInstall, uint32_t messageType, MSIHANDLE hRecord)
{
    OBJECT *r = object(hRecord, RECORD);
    WCHAR *text;
    int ret = 0;
    if (!object(hInstall, SESSION) || !r) return -1;
    text = malloc((format(r, NULL) + 1) * sizeof *text);
    format(r, text);
    if (ui && (uiFilter & (1u << (messageType >> 24))))
        ret = ui(uiContext, messageType, text);
    else {
        for (WCHAR *c = text; *c; c++)                           /* UTF-8 */
            if (*c < 0x80) fputc(*c, stderr);
            else if (*c < 0x800) fprintf(stderr, "%c%c", 0xC0 | *c >> 6, 0x80 | (*c & 0x3F));
            else fprintf(stderr, "%c%c%c", 0xE0 | *c >> 12, 0x80 | (*c >> 6 & 0x3F), 0x80 | (*c & 0x3F));
        fputc('\n', stderr);
    }
    free(text);
    return ret;
}
