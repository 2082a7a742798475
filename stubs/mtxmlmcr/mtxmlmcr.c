/*
 * Stand-in for the check scanner's native library "mtxmlmcr" (MICR / ID card / magstripe reader).
 * The device cannot be had here, so this plays one device named MICR1 for CheckReader.vb, with
 * only the functions CheckReader calls. It is not the maker's library.
 *
 * The document "in the feeder" is read, at every call, from the file that the environment variable
 * MTXMLMCR_FEEDER names (set before the process starts): a line "MICR=T021000021T 123456789U 1001"
 * puts a check in the manual feeder; lines "Track1=...", "Track2=...", "Track3=..." put a card with
 * those magstripe tracks in the ID feeder; a missing or empty file leaves both feeders empty.
 * No image can cross this runtime's strings, so every image is reported with ImageSize 0.
 *
 * Calling convention (Declare ... ByRef String on .NET): each string arrives as char **; *p is the
 * NUL-terminated ANSI text, its byte length in the 4 bytes before it. Results are written there,
 * NUL-terminated, never past that length. ByRef Integer is int *.
 * Build: gcc -shared -fPIC -o libmtxmlmcr.so mtxmlmcr.c
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define DEVICE "MICR1"
#define FIRMWARE "STANDIN-1.0"
enum { OK = 0, BAD_PARAMETER = 2, DEVICE_NOT_FOUND = 6, IMAGE_NOT_FOUND = 14, NO_CHECKS_PRESENT = 15,
       KEY_NOT_FOUND = 17, SECTION_NOT_FOUND = 18, DEVICE_NOT_OPEN = 26, BAD_BUFFER_LENGTH = 56,
       BAD_QUERY_PARM = 57 };

static int is_open, checks_read, cards_read, front_prints, back_prints;

/* A document of Section/Key values, written as <MICR><Section><Key>value</Key>...</Section>...</MICR>. */
typedef struct { char section[64], key[64], value[256]; } Entry;
typedef struct { int n; Entry e[64]; } Doc;
typedef struct { char micr[256], track[3][256]; } Feeder;

static const char *str(char **p) { return p && *p ? *p : ""; }

static int capacity(char **p, int *size) {
    int n = p && *p ? *(int *)(*p - 4) : 0;
    return size && *size < n ? *size : n;
}

/* Writes text into the caller's buffer; pad fills the rest with spaces so the buffer keeps its
   length for the next call (the runtime copies back only up to the first NUL). */
static int put(char **p, int *size, const char *text, int pad) {
    int cap = capacity(p, size), n = (int)strlen(text);
    if (n + 1 > cap) {
        if (size) *size = n + 1;
        return BAD_BUFFER_LENGTH;
    }
    memcpy(*p, text, n + 1);
    if (pad) {
        memset(*p + n, ' ', cap - 1 - n);
        (*p)[cap - 1] = 0;
    }
    return OK;
}

static int device(char **name) {
    if (strcmp(str(name), DEVICE)) return DEVICE_NOT_FOUND;
    return is_open ? OK : DEVICE_NOT_OPEN;
}

static Entry *find(Doc *d, const char *section, const char *key) {
    for (int i = 0; i < d->n; i++)
        if (!strcmp(d->e[i].section, section) && (!key || !strcmp(d->e[i].key, key))) return &d->e[i];
    return NULL;
}

static void set(Doc *d, const char *section, const char *key, const char *value) {
    Entry *e = find(d, section, key);
    if (!e && d->n < 64) {
        e = &d->e[d->n++];
        snprintf(e->section, sizeof e->section, "%s", section);
        snprintf(e->key, sizeof e->key, "%s", key);
    }
    if (e) snprintf(e->value, sizeof e->value, "%s", value);
}

static const char *value(Doc *d, const char *section, const char *key) {
    Entry *e = find(d, section, key);
    return e ? e->value : "";
}

/* Reads "<name>" after any spaces; returns the text after '>' or NULL. */
static const char *tag(const char *s, char *name, int max) {
    int i = 0;
    while (*s == ' ' || *s == '\r' || *s == '\n' || *s == '\t') s++;
    if (*s++ != '<') return NULL;
    while (*s && *s != '>' && i < max - 1) name[i++] = *s++;
    name[i] = 0;
    return *s == '>' ? s + 1 : NULL;
}

static void parse(const char *s, Doc *d) {
    char section[64], key[64], text[256];
    d->n = 0;
    if (!(s = tag(s, section, sizeof section))) return;
    while ((s = tag(s, section, sizeof section)) && section[0] != '/') {
        while ((s = tag(s, key, sizeof key)) && key[0] != '/') {
            int i = 0;
            for (; *s && *s != '<'; s++) {
                char c = *s;
                if (c == '&') {
                    c = !strncmp(s, "&lt;", 4) ? '<' : !strncmp(s, "&gt;", 4) ? '>' : '&';
                    s += c == '&' ? 4 : 3;
                }
                if (i < (int)sizeof text - 1) text[i++] = c;
            }
            text[i] = 0;
            set(d, section, key, text);
            if (!(s = tag(s, key, sizeof key))) return;
        }
        if (!s) return;
    }
}

static void cat(char *out, size_t max, const char *text, int escape) {
    size_t n = strlen(out);
    for (; *text && n + 6 < max; text++) {
        const char *x = !escape ? NULL : *text == '<' ? "&lt;" : *text == '>' ? "&gt;" : *text == '&' ? "&amp;" : NULL;
        if (x) { strcpy(out + n, x); n += strlen(x); } else out[n++] = *text;
    }
    out[n] = 0;
}

static void serialize(Doc *d, char *out, size_t max) {
    strcpy(out, "<MICR>");
    for (int i = 0; i < d->n; i++) {
        if (find(d, d->e[i].section, NULL) != &d->e[i]) continue; /* each section once, at its first key */
        cat(out, max, "<", 0); cat(out, max, d->e[i].section, 0); cat(out, max, ">", 0);
        for (int j = i; j < d->n; j++) {
            if (strcmp(d->e[j].section, d->e[i].section)) continue;
            cat(out, max, "<", 0); cat(out, max, d->e[j].key, 0); cat(out, max, ">", 0);
            cat(out, max, d->e[j].value, 1);
            cat(out, max, "</", 0); cat(out, max, d->e[j].key, 0); cat(out, max, ">", 0);
        }
        cat(out, max, "</", 0); cat(out, max, d->e[i].section, 0); cat(out, max, ">", 0);
    }
    cat(out, max, "</MICR>", 0);
}

static void read_feeder(Feeder *f) {
    char line[512];
    const char *path = getenv("MTXMLMCR_FEEDER");
    FILE *fp = path ? fopen(path, "r") : NULL;
    memset(f, 0, sizeof *f);
    if (!fp) return;
    while (fgets(line, sizeof line, fp)) {
        line[strcspn(line, "\r\n")] = 0;
        if (!strncmp(line, "MICR=", 5)) snprintf(f->micr, sizeof f->micr, "%.250s", line + 5);
        else if (!strncmp(line, "Track", 5) && line[5] >= '1' && line[5] <= '3' && line[6] == '=')
            snprintf(f->track[line[5] - '1'], sizeof f->track[0], "%.250s", line + 7);
    }
    fclose(fp);
}

static int card_present(Feeder *f) { return f->track[0][0] || f->track[1][0] || f->track[2][0]; }

/* Copies from..to without spaces. */
static void field(char *out, const char *from, const char *to) {
    int i = 0;
    for (; from && from < to && i < 63; from++)
        if (*from != ' ') out[i++] = *from;
    out[i] = 0;
}

/* MICR line: [U serial U] T routing T account U [serial]; T is the transit symbol, U on-us. */
static void set_micr(Doc *d, const char *line) {
    char transit[64], account[64], serial[64];
    const char *end = line + strlen(line), *t1 = strchr(line, 'T'), *t2 = t1 ? strchr(t1 + 1, 'T') : NULL;
    const char *rest = t2 ? t2 + 1 : line, *u = strchr(rest, 'U'), *aux = strchr(line, 'U');
    const char *aux_end = aux ? strchr(aux + 1, 'U') : NULL;
    field(transit, t1 ? t1 + 1 : NULL, t2);
    field(account, rest, u ? u : end);
    field(serial, u ? u + 1 : NULL, end);
    if (!serial[0] && t1 && aux_end && aux_end < t1) field(serial, aux + 1, aux_end);
    set(d, "DocInfo", "MICRRaw", line);
    set(d, "DocInfo", "MICRTransit", transit);
    set(d, "DocInfo", "MICRAcct", account);
    set(d, "DocInfo", "MICRSerNum", serial);
}

int MTMICRGetDevice(int index, char **name) {
    return index == 1 ? put(name, NULL, DEVICE, 0) : DEVICE_NOT_FOUND;
}

int MTMICROpenDevice(char **name) {
    if (strcmp(str(name), DEVICE)) return DEVICE_NOT_FOUND;
    is_open = 1;
    return OK;
}

int MTMICRCloseDevice(char **name) {
    int rc = device(name);
    if (!rc) is_open = 0;
    return rc;
}

static int set_value(char **options, const char *section, const char *key, char **text, int *size) {
    static Doc d;
    static char out[8192];
    parse(str(options), &d);
    set(&d, section, key, str(text));
    serialize(&d, out, sizeof out);
    return put(options, size, out, 1);
}

static int get_value(char **doc, const char *section, const char *key, char **result, int *size) {
    static Doc d;
    parse(str(doc), &d);
    Entry *e = find(&d, section, key);
    if (!e) return find(&d, section, NULL) ? KEY_NOT_FOUND : SECTION_NOT_FOUND;
    return put(result, size, e->value, 0);
}

int MTMICRSetValue(char **options, char **section, char **key, char **text, int *size) {
    return set_value(options, str(section), str(key), text, size);
}

int MTMICRGetValue(char **doc, char **section, char **key, char **result, int *size) {
    return get_value(doc, str(section), str(key), result, size);
}

/* An indexed key is kept as the key name followed by its index, e.g. ImageColor1. */
int MTMICRSetIndexValue(char **options, char **section, char **key, int index, char **text, int *size) {
    char name[64];
    snprintf(name, sizeof name, "%s%d", str(key), index);
    return set_value(options, str(section), name, text, size);
}

int MTMICRGetIndexValue(char **doc, char **section, char **key, int index, char **result, int *size) {
    char name[64];
    snprintf(name, sizeof name, "%s%d", str(key), index);
    return get_value(doc, str(section), name, result, size);
}

int MTMICRQueryInfo(char **device_name, char **query, char **result, int *size) {
    char xml[1024];
    Feeder f;
    const char *q = str(query);
    int rc = device(device_name);
    if (rc) return rc;
    read_feeder(&f);
    if (!strcmp(q, "DeviceInfo"))
        snprintf(xml, sizeof xml, "<DeviceInfo><DeviceName>%s</DeviceName><Firmware>%s</Firmware></DeviceInfo>", DEVICE, FIRMWARE);
    else if (!strcmp(q, "DeviceStatus"))
        snprintf(xml, sizeof xml, "<DeviceStatus><ManualFeeder>%s</ManualFeeder><IDFeeder>%s</IDFeeder></DeviceStatus>",
                 f.micr[0] ? "DOCPRESENT" : "EMPTY", card_present(&f) ? "DOCPRESENT" : "EMPTY");
    else if (!strcmp(q, "DeviceUsage"))
        snprintf(xml, sizeof xml, "<DeviceUsage><ChecksRead>%d</ChecksRead><CardsRead>%d</CardsRead><FrontPrints>%d</FrontPrints>"
                 "<BackPrints>%d</BackPrints></DeviceUsage>", checks_read, cards_read, front_prints, back_prints);
    else if (!strcmp(q, "DeviceCapabilities"))
        snprintf(xml, sizeof xml, "<DeviceCapabilities><Firmware>%s</Firmware><MICR>YES</MICR><MSR>YES</MSR><IDFeeder>YES</IDFeeder>"
                 "<Endorser>FRONT BACK</Endorser><ImageTransfer>NO</ImageTransfer></DeviceCapabilities>", FIRMWARE);
    else
        return BAD_QUERY_PARM;
    return put(result, size, xml, 0);
}

/* Reads the document the options' DocFeed asks for (MANUAL: a check; MSR or ID: a card) and
   writes the DocInfo document, whose CommandStatus/ReturnCode is also the call's result. */
int MTMICRProcessCheck(char **device_name, char **options, char **docinfo, int *size) {
    static Doc opt, out;
    static char xml[4096];
    char number[16];
    Feeder f;
    int rc = device(device_name), check, images;
    parse(str(options), &opt);
    const char *feed = value(&opt, "ProcessOptions", "DocFeed"), *endorse = value(&opt, "ProcessOptions", "Endorse");
    check = !strcmp(feed, "MANUAL");
    read_feeder(&f);
    if (!rc && !check && strcmp(feed, "MSR") && strcmp(feed, "ID")) rc = BAD_PARAMETER;
    if (!rc && !(check ? f.micr[0] != 0 : card_present(&f))) rc = NO_CHECKS_PRESENT;
    out.n = 0;
    snprintf(number, sizeof number, "%d", rc);
    set(&out, "CommandStatus", "ReturnCode", number);
    if (!rc) {
        set(&out, "DeviceCapabilities", "Firmware", FIRMWARE);
        if (check) {
            set_micr(&out, f.micr);
            checks_read++;
            if ((!strcmp(endorse, "BACK") || !strcmp(endorse, "BOTH")) && *value(&opt, "Endorser", "PrintData")) back_prints++;
            if ((!strcmp(endorse, "FRONT") || !strcmp(endorse, "BOTH")) && *value(&opt, "Endorser", "PrintFrontData")) front_prints++;
        } else {
            cards_read++;
        }
        if (!strcmp(feed, "MSR"))
            for (int i = 0; i < 3; i++) {
                char key[24];
                snprintf(key, sizeof key, "TrackData%d", i + 1);
                set(&out, "MSRInfo", key, f.track[i]);
            }
        images = atoi(value(&opt, "ImageOptions", "Number"));
        for (int i = 1; i <= images; i++) {
            char key[24];
            snprintf(key, sizeof key, "ImageSize%d", i);
            set(&out, "ImageInfo", key, "0");
        }
    }
    serialize(&out, xml, sizeof xml);
    int written = put(docinfo, size, xml, 0);
    return rc ? rc : written;
}

int MTMICRGetImage(char **device_name, char **image_id, char **buffer, int *size) {
    int rc = device(device_name);
    return rc ? rc : IMAGE_NOT_FOUND;
}
