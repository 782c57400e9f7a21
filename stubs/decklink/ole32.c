/*
 * Stand-in for the DeckLink driver, for machines that have none (and no COM). Mono creates
 * New CDeckLinkIterator through CoCreateInstance in "ole32.dll", which it looks up as
 * libole32.so on LD_LIBRARY_PATH; this library answers it with plain COM objects whose
 * vtables follow the interfaces of src/DeckLink_Interface_API.vb.
 *
 * The cards come from the text file that DECKLINK_CARDS names, read afresh on each
 * CoCreateInstance. One card a line: its display name, then, for a card that has profiles, a
 * colon and its profiles' four-character IDs separated by spaces; '*' after an ID marks the
 * active profile, '!' one that the card refuses to activate. SetActive writes the file back.
 *
 * Build: gcc -shared -fPIC -o libole32.so ole32.c
 */
#include <iconv.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef int32_t HRESULT;
typedef struct { uint32_t a; uint16_t b, c; uint8_t d[8]; } GUID;

#define S_OK 0
#define S_FALSE 1
#define E_NOTIMPL ((HRESULT)0x80004001)
#define E_NOINTERFACE ((HRESULT)0x80004002)
#define E_ACCESSDENIED ((HRESULT)0x80070005)
#define E_INVALIDARG ((HRESULT)0x80070057)
#define REGDB_E_CLASSNOTREG ((HRESULT)0x80040154)
#define BMDDeckLinkProfileID 0x70726964 /* 'prid' */

static const GUID CLSID_CDeckLinkIterator = {0x1F2E109A, 0x8F4F, 0x49E4, {0x92, 0x03, 0x13, 0x55, 0x95, 0xCB, 0x6F, 0xA5}};
static const GUID IID_IUnknown = {0x00000000, 0x0000, 0x0000, {0xC0, 0, 0, 0, 0, 0, 0, 0x46}};
static const GUID IID_IDeckLinkIterator = {0x50FB36CD, 0x3063, 0x4B73, {0xBD, 0xBB, 0x95, 0x80, 0x87, 0xF2, 0xD8, 0xBA}};
static const GUID IID_IDeckLink = {0xC418FBDD, 0x0587, 0x48ED, {0x8F, 0xE5, 0x64, 0x0F, 0x0A, 0x14, 0xAF, 0x91}};
static const GUID IID_IDeckLinkProfileAttributes = {0x17D4BF8E, 0x4911, 0x473A, {0x80, 0xA0, 0x73, 0x1C, 0xF6, 0xFF, 0x34, 0x5B}};
static const GUID IID_IDeckLinkProfileIterator = {0x29E5A8C0, 0x8BE4, 0x46EB, {0x93, 0xAC, 0x31, 0xDA, 0xAB, 0x5B, 0x7B, 0xF2}};
static const GUID IID_IDeckLinkProfileManager = {0x30D41429, 0x3998, 0x4B6D, {0x84, 0xF8, 0x78, 0xC9, 0x4A, 0x79, 0x7C, 0x6E}};
static const GUID IID_IDecklinkProfile = {0x16093466, 0x674A, 0x432B, {0x9D, 0xA0, 0x1A, 0xC2, 0xC5, 0xA8, 0x24, 0x1C}};

typedef struct { char id[4]; int active, refused; } Profile;

/* One struct for every object: an iterator (of cards or of profiles), a card or a profile.
 * vtbl2 is the second interface: a card's profile manager, a profile's attributes. */
typedef struct Obj {
    void **vtbl, **vtbl2;
    const GUID *iid, *iid2;
    long refs;
    struct Obj *owner;              /* the card of a profile */
    struct Obj **items;             /* what an iterator hands out */
    int count, pos;
    char *name, *path;              /* a card: its name, its file and its line in that file */
    int line, nprofiles, index;     /* index: a profile's place in its card's profiles */
    Profile *profiles;
} Obj;

/* The vtables, filled in below the methods */
static void *iterator_methods[4], *profile_methods[7], *attributes_methods[7];

/* From a pointer to an object's second interface (&o->vtbl2) back to the object */
#define SECOND(self) ((Obj *)((void ***)(self) - 1))

static Obj *new_object(void **vtbl, const GUID *iid, void **vtbl2, const GUID *iid2)
{
    Obj *o = calloc(1, sizeof *o);
    o->vtbl = vtbl, o->iid = iid, o->vtbl2 = vtbl2, o->iid2 = iid2, o->refs = 1;
    return o;
}

static void add_item(Obj *list, Obj *item)
{
    list->items = realloc(list->items, (list->count + 1) * sizeof *list->items);
    list->items[list->count++] = item;
}

static int same(const GUID *x, const GUID *y) { return memcmp(x, y, sizeof *x) == 0; }

static uint32_t AddRef(Obj *o) { return __atomic_add_fetch(&o->refs, 1, __ATOMIC_SEQ_CST); }

static uint32_t Release(Obj *o)
{
    long refs = __atomic_sub_fetch(&o->refs, 1, __ATOMIC_SEQ_CST);
    if (refs == 0) {
        for (int i = 0; i < o->count; i++)
            Release(o->items[i]);
        if (o->owner)
            Release(o->owner);
        free(o->items), free(o->name), free(o->path), free(o->profiles), free(o);
    }
    return refs;
}

static HRESULT QueryInterface(Obj *o, const GUID *iid, void **out)
{
    if (same(iid, &IID_IUnknown) || same(iid, o->iid))
        *out = &o->vtbl;
    else if (o->vtbl2 && same(iid, o->iid2))
        *out = &o->vtbl2;
    else
        return *out = NULL, E_NOINTERFACE;
    AddRef(o);
    return S_OK;
}

static HRESULT QueryInterface2(void *self, const GUID *iid, void **out) { return QueryInterface(SECOND(self), iid, out); }
static uint32_t AddRef2(void *self) { return AddRef(SECOND(self)); }
static uint32_t Release2(void *self) { return Release(SECOND(self)); }
static HRESULT NotImplemented(void) { return E_NOTIMPL; }

/* IDeckLinkIterator.Next and IDeckLinkProfileIterator.Next */
static HRESULT Next(Obj *o, Obj **out)
{
    if (o->pos == o->count)
        return *out = NULL, S_FALSE;
    *out = o->items[o->pos++];
    AddRef(*out);
    return S_OK;
}

/* IDeckLink.GetDisplayName: a BSTR as Mono lays it out, a byte count before UTF-16 text */
static HRESULT GetDisplayName(Obj *card, char **name)
{
    size_t in = strlen(card->name), out = 2 * in;
    char *text = malloc(4 + out + 2), *from = card->name, *to = text + 4;
    iconv_t cd = iconv_open("UTF-16LE", "UTF-8");
    iconv(cd, &from, &in, &to, &out);
    iconv_close(cd);
    *(uint32_t *)text = to - text - 4;
    to[0] = to[1] = 0;
    *name = text + 4;
    return S_OK;
}

static int64_t fourcc(const char *id)
{
    return (uint32_t)(uint8_t)id[0] << 24 | (uint8_t)id[1] << 16 | (uint8_t)id[2] << 8 | (uint8_t)id[3];
}

static Obj *new_profile(Obj *card, int index)
{
    Obj *profile = new_object(profile_methods, &IID_IDecklinkProfile, attributes_methods, &IID_IDeckLinkProfileAttributes);
    profile->owner = card, profile->index = index;
    AddRef(card);
    return profile;
}

/* IDeckLinkProfileManager.GetProfiles: the card's profiles in file order */
static HRESULT GetProfiles(void *self, Obj **out)
{
    Obj *card = SECOND(self);
    *out = new_object(iterator_methods, &IID_IDeckLinkProfileIterator, NULL, NULL);
    for (int i = 0; i < card->nprofiles; i++)
        add_item(*out, new_profile(card, i));
    return S_OK;
}

static HRESULT GetProfile(void *self, int32_t id, Obj **out)
{
    Obj *card = SECOND(self);
    for (int i = 0; i < card->nprofiles; i++)
        if (fourcc(card->profiles[i].id) == (uint32_t)id)
            return *out = new_profile(card, i), S_OK;
    return *out = NULL, S_FALSE;
}

static HRESULT IsActive(Obj *profile, int32_t *active)
{
    *active = profile->owner->profiles[profile->index].active;
    return S_OK;
}

/* Rewrites the card's own line of its file; the other lines stay as they are. */
static void write_back(Obj *card)
{
    FILE *file = fopen(card->path, "r");
    if (!file)
        return;
    char *text = NULL, *line = NULL;
    size_t size = 0, cap = 0;
    FILE *out = open_memstream(&text, &size);
    for (int n = 0; getline(&line, &cap, file) >= 0; n++) {
        if (n != card->line) {
            fputs(line, out);
            continue;
        }
        fprintf(out, "%s:", card->name);
        for (int i = 0; i < card->nprofiles; i++) {
            Profile *p = &card->profiles[i];
            fprintf(out, " %.4s%s%s", p->id, p->active ? "*" : "", p->refused ? "!" : "");
        }
        fputc('\n', out);
    }
    fclose(file), fclose(out), free(line);
    if ((file = fopen(card->path, "w")))
        fwrite(text, 1, size, file), fclose(file);
    free(text);
}

static HRESULT SetActive(Obj *profile)
{
    Obj *card = profile->owner;
    if (card->profiles[profile->index].refused)
        return E_ACCESSDENIED;
    for (int i = 0; i < card->nprofiles; i++)
        card->profiles[i].active = i == profile->index;
    write_back(card);
    return S_OK;
}

static HRESULT GetInt(void *self, int32_t id, int64_t *value)
{
    Obj *profile = SECOND(self);
    if (id != BMDDeckLinkProfileID)
        return E_INVALIDARG;
    *value = fourcc(profile->owner->profiles[profile->index].id);
    return S_OK;
}

static void *iterator_methods[] = {QueryInterface, AddRef, Release, Next};
static void *card_methods[] = {QueryInterface, AddRef, Release, NotImplemented, GetDisplayName};
static void *manager_methods[] = {QueryInterface2, AddRef2, Release2, GetProfiles, GetProfile, NotImplemented};
static void *profile_methods[] = {QueryInterface, AddRef, Release, NotImplemented, IsActive, SetActive, NotImplemented};
static void *attributes_methods[] = {QueryInterface2, AddRef2, Release2, NotImplemented, GetInt, NotImplemented, NotImplemented};

static Obj *read_cards(void)
{
    Obj *iterator = new_object(iterator_methods, &IID_IDeckLinkIterator, NULL, NULL);
    const char *path = getenv("DECKLINK_CARDS");
    FILE *file = path ? fopen(path, "r") : NULL;
    char *line = NULL;
    size_t cap = 0;
    for (int n = 0; file && getline(&line, &cap, file) >= 0; n++) {
        line[strcspn(line, "\r\n")] = 0;
        if (line[strspn(line, " \t")] == 0 || line[0] == '#')
            continue;
        char *colon = strrchr(line, ':');
        Obj *card = new_object(card_methods, &IID_IDeckLink, colon ? manager_methods : NULL, &IID_IDeckLinkProfileManager);
        card->path = strdup(path), card->line = n;
        if (colon) {
            *colon = 0;
            for (char *id = strtok(colon + 1, " \t"); id; id = strtok(NULL, " \t")) {
                if (strlen(id) < 4)
                    continue;
                card->profiles = realloc(card->profiles, (card->nprofiles + 1) * sizeof *card->profiles);
                Profile *p = &card->profiles[card->nprofiles++];
                memcpy(p->id, id, 4);
                p->active = strchr(id + 4, '*') != NULL;
                p->refused = strchr(id + 4, '!') != NULL;
            }
        }
        size_t end = strlen(line);
        while (end > 0 && (line[end - 1] == ' ' || line[end - 1] == '\t'))
            line[--end] = 0;
        card->name = strdup(line);
        add_item(iterator, card);
    }
    if (file)
        fclose(file);
    free(line);
    return iterator;
}

HRESULT CoCreateInstance(const GUID *clsid, void *outer, uint32_t context, const GUID *iid, void **out)
{
    if (!same(clsid, &CLSID_CDeckLinkIterator))
        return *out = NULL, REGDB_E_CLASSNOTREG;
    Obj *iterator = read_cards();
    HRESULT result = QueryInterface(iterator, iid, out);
    Release(iterator);
    return result;
}
