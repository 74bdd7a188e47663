/* AutoCAD stand-in: libaccore.so, the native accore.dll that the plug-ins DllImport.
   One table of LISP symbols: acedPutSym sets a value, acedDefun defines a function,
   acedGetSym hands a value back, acedInvoke runs a defined function (answers RTNORM).
   Names are UTF-16 (ACHAR is 2 bytes, as on Windows) and case-insensitive, as in LISP.
   resbuf layout (shared with ResultBuffer in stubs/AutoCAD/Api.vb), 64-bit offsets:
   0 rbnext, 8 restype (short), 16 resval (union; RTSTR: pointer to a UTF-16 string). */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

#define RTNORM 5100
#define RTERROR (-5001)
#define RTSTR 5005
#define RTNIL 5019

typedef uint16_t ACHAR;
struct resbuf { struct resbuf *rbnext; short restype; union { double rreal; short rint; ACHAR *rstring; } resval; };
struct sym { struct sym *next; ACHAR *name; int func; struct resbuf *value; };
static struct sym *table;

static size_t len(const ACHAR *s) { size_t n = 0; while (s[n]) n++; return n; }
static ACHAR *dup(const ACHAR *s) { size_t n = (len(s) + 1) * sizeof(ACHAR); return memcpy(malloc(n), s, n); }
static ACHAR low(ACHAR c) { return c >= 'A' && c <= 'Z' ? c + 32 : c; }

static struct sym *find(const ACHAR *name, int add)
{
    struct sym *s;
    for (s = table; s; s = s->next) {
        size_t i = 0;
        while (s->name[i] && low(s->name[i]) == low(name[i])) i++;
        if (!s->name[i] && !name[i]) return s;
    }
    if (!add) return NULL;
    s = calloc(1, sizeof *s);
    s->name = dup(name); s->next = table; table = s;
    return s;
}

int acutRelRb(struct resbuf *rb)
{
    while (rb) {
        struct resbuf *n = rb->rbnext;
        if (rb->restype == RTSTR) free(rb->resval.rstring);
        free(rb); rb = n;
    }
    return RTNORM;
}

static struct resbuf *copy(const struct resbuf *rb)
{
    struct resbuf *first = NULL, **p = &first;
    for (; rb; rb = rb->rbnext, p = &(*p)->rbnext) {
        *p = malloc(sizeof **p);
        **p = *rb; (*p)->rbnext = NULL;
        if (rb->restype == RTSTR && rb->resval.rstring) (*p)->resval.rstring = dup(rb->resval.rstring);
    }
    return first;
}

/* value NULL sets the symbol to nil, which also undoes a defun, as (setq c:x nil) does */
int acedPutSym(const ACHAR *name, const struct resbuf *value)
{
    struct sym *s = find(name, 1);
    acutRelRb(s->value);
    s->value = copy(value); s->func = 0;
    return RTNORM;
}

int acedDefun(const ACHAR *name, int funcno)
{
    struct sym *s = find(name, 1);
    acutRelRb(s->value);
    s->value = NULL; s->func = 1;
    return RTNORM;
}

int acedGetSym(const ACHAR *name, struct resbuf **value)
{
    struct sym *s = find(name, 0);
    if (s && s->value) { *value = copy(s->value); return RTNORM; }
    *value = calloc(1, sizeof **value);
    (*value)->restype = RTNIL;
    return RTNORM;
}

int acedInvoke(const struct resbuf *args, struct resbuf **result)
{
    struct sym *s = args && args->restype == RTSTR ? find(args->resval.rstring, 0) : NULL;
    *result = NULL;
    return s && s->func ? RTNORM : RTERROR;
}
