/* Stand-in for the installed desktop label program's DLLs (LabelMan.dll and tsilbprv.dll), a
   host program, renderer and printer spooler that can't be had here. It reads the format
   files, keeps the strings and field values the site hands it, answers database key options
   from a text table beside the format (<format>.txt: one row a record, up to three
   tab-separated keys), previews a label as a blank bitmap, lists the printers of
   $LABEL_PROGRAM_HOME/printers.txt (name, description, driver family, model, vendor; tab
   separated) and spools each print job as one line to $LABEL_PROGRAM_HOME/spool.txt. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAX_RECORDS 256
#define MAX_OPTIONS 51200
#define FID_NAME 205
#define FID_DBASEKEYS 229
#define FID_KEY1_FILTER 2010
#define FID_JOBUSERID 2102
#define FID_WHERE 2105

typedef struct Saved {
    int record, fid;
    char *value;
    struct Saved *next;
} Saved;

typedef struct {
    char *path;
    int records, current;
    char *names[MAX_RECORDS];
    char *values[MAX_RECORDS];
    unsigned char keyWidths[MAX_RECORDS][3];
    Saved *saved;
} Label;

typedef struct {
    unsigned char prdriver, prtr, parallel, prvend;
    uint16_t ipport;
    char name[32];
    char desc[64];
} PrinterInfo;

typedef struct {
    uint32_t version;
    void *debugEventCallback;
    int suppressBackgroundThread, suppressExternalCodecs;
} GdiplusStartupInput;

int GdiplusStartup(uintptr_t *token, const GdiplusStartupInput *input, void *output);
int GdipCreateBitmapFromScan0(int width, int height, int stride, int format, void *scan0, void **bitmap);
int GdipGetImageGraphicsContext(void *image, void **graphics);
int GdipGraphicsClear(void *graphics, uint32_t color);
int GdipDeleteGraphics(void *graphics);

static unsigned read16(const unsigned char *p) { return p[0] | p[1] << 8; }

static char *duplicate(const char *text) { return strdup(text ? text : ""); }

/* Records as the site's LabelInfo reads them: an 8-byte head (size, id, record length), then
   properties of a 4-byte head (size, id) and their data. Record 0 is the label, n the nth field. */
void *lbread(const char *fileName, int all)
{
    FILE *file = fopen(fileName, "rb");
    unsigned char *data;
    long size, at = 0;
    Label *label;
    if (!file)
        return NULL;
    fseek(file, 0, SEEK_END);
    size = ftell(file);
    rewind(file);
    data = malloc(size > 0 ? size : 1);
    if (size <= 0 || fread(data, 1, size, file) != (size_t)size) {
        fclose(file);
        free(data);
        return NULL;
    }
    fclose(file);
    label = calloc(1, sizeof *label);
    label->path = duplicate(fileName);
    while (at + 8 <= size && label->records < MAX_RECORDS) {
        long length = data[at + 4] | data[at + 5] << 8 | data[at + 6] << 16 | (long)data[at + 7] << 24;
        long property = at + read16(data + at);
        if (length < 8 || at + length > size)
            break;
        while (property + 4 <= at + length) {
            unsigned propertySize = read16(data + property), fid = read16(data + property + 2);
            if (propertySize < 4)
                break;
            if (fid == FID_NAME)
                label->names[label->records] = strndup((char *)data + property + 4, propertySize - 4);
            if (fid == FID_DBASEKEYS && propertySize >= 13)
                memcpy(label->keyWidths[label->records], data + property + 10, 3);
            property += propertySize;
        }
        label->records++;
        at += length;
    }
    free(data);
    return label;
}

void lbfree(Label *label)
{
    int i;
    if (!label)
        return;
    for (i = 0; i < label->records; i++) {
        free(label->names[i]);
        free(label->values[i]);
    }
    while (label->saved) {
        Saved *next = label->saved->next;
        free(label->saved->value);
        free(label->saved);
        label->saved = next;
    }
    free(label->path);
    free(label);
}

void *lbset(Label *label, int record)
{
    label->current = record;
    return label;
}

static Saved *find(Label *label, int record, int fid)
{
    Saved *saved;
    for (saved = label->saved; saved; saved = saved->next)
        if (saved->record == record && saved->fid == fid)
            return saved;
    return NULL;
}

void *lbsavestr(Label *label, uint16_t fid, const char *value)
{
    Saved *saved = find(label, label->current, fid);
    if (!saved) {
        saved = calloc(1, sizeof *saved);
        saved->record = label->current;
        saved->fid = fid;
        saved->next = label->saved;
        label->saved = saved;
    }
    free(saved->value);
    saved->value = duplicate(value);
    return label;
}

static const char *savedValue(Label *label, int record, int fid)
{
    Saved *saved = find(label, record, fid);
    return saved ? saved->value : "";
}

void SetFieldValue(Label *label, const char *name, const char *value)
{
    int i;
    for (i = 1; i < label->records; i++)
        if (label->names[i] && strcmp(label->names[i], name) == 0) {
            free(label->values[i]);
            label->values[i] = duplicate(value);
        }
}

/* The preview is a blank white bitmap; GDI+ is started here because the site may call this
   before System.Drawing has started it. */
void *MakeLabelPreview(Label *label, int test)
{
    static uintptr_t token;
    GdiplusStartupInput input = { 1, NULL, 0, 0 };
    void *bitmap = NULL, *graphics = NULL;
    if (!token)
        GdiplusStartup(&token, &input, NULL);
    if (GdipCreateBitmapFromScan0(400, 250, 0, 0x26200A, NULL, &bitmap) != 0)
        return NULL;
    if (GdipGetImageGraphicsContext(bitmap, &graphics) == 0) {
        GdipGraphicsClear(graphics, 0xFFFFFFFF);
        GdipDeleteGraphics(graphics);
    }
    return bitmap;
}

static int matches(const char *filter, const char *key)
{
    return !*filter || strcmp(filter, "%") == 0 || strcmp(filter, key) == 0;
}

/* Distinct keys of column keyIndex from offset on, each at the field's key width plus one. */
int TListKeyOptions(Label *label, int offset, char *options, uint16_t keyIndex)
{
    char tablePath[4096], line[1024];
    char *dot, *keys[3];
    int width, stride, distinct = 0, written = 0, i;
    char **seen;
    FILE *table;
    if (keyIndex > 2 || label->current <= 0 || label->current >= label->records)
        return 0;
    width = label->keyWidths[label->current][keyIndex];
    stride = width + 1;
    snprintf(tablePath, sizeof tablePath, "%s", label->path);
    dot = strrchr(tablePath, '.');
    if (dot)
        strcpy(dot, ".txt");
    table = fopen(tablePath, "r");
    if (!table)
        return 0;
    seen = calloc(MAX_OPTIONS + offset, sizeof *seen);
    while (fgets(line, sizeof line, table) && written < MAX_OPTIONS) {
        line[strcspn(line, "\r\n")] = 0;
        keys[0] = line;
        for (i = 1; i < 3; i++) {
            keys[i] = keys[i - 1] ? strchr(keys[i - 1], '\t') : NULL;
            if (keys[i])
                *keys[i]++ = 0;
        }
        if (!keys[keyIndex])
            continue;
        if (keyIndex >= 1 && !matches(savedValue(label, label->current, FID_KEY1_FILTER), keys[0]))
            continue;
        if (keyIndex == 2 && !matches(savedValue(label, label->current, FID_KEY1_FILTER + 1), keys[1]))
            continue;
        for (i = 0; i < distinct && strcmp(seen[i], keys[keyIndex]) != 0; i++) {}
        if (i < distinct)
            continue;
        seen[distinct++] = strdup(keys[keyIndex]);
        if (distinct > offset) {
            memset(options + written * stride, 0, stride);
            strncpy(options + written * stride, keys[keyIndex], width);
            written++;
        }
    }
    fclose(table);
    for (i = 0; i < distinct; i++)
        free(seen[i]);
    free(seen);
    return written;
}

static FILE *openHome(const char *name, const char *mode)
{
    char path[4096];
    const char *home = getenv("LABEL_PROGRAM_HOME");
    if (!home)
        return NULL;
    snprintf(path, sizeof path, "%s/%s", home, name);
    return fopen(path, mode);
}

static int readPrinter(int index, PrinterInfo *info)
{
    char line[512], *columns[5];
    int row = 0, found = 0, i;
    FILE *printers = openHome("printers.txt", "r");
    if (!printers)
        return 0;
    while (!found && fgets(line, sizeof line, printers)) {
        line[strcspn(line, "\r\n")] = 0;
        if (!*line || row++ != index)
            continue;
        columns[0] = line;
        for (i = 1; i < 5; i++) {
            columns[i] = columns[i - 1] ? strchr(columns[i - 1], '\t') : NULL;
            if (columns[i])
                *columns[i]++ = 0;
        }
        memset(info, 0, sizeof *info);
        snprintf(info->name, sizeof info->name, "%s", columns[0]);
        snprintf(info->desc, sizeof info->desc, "%s", columns[1] ? columns[1] : "");
        info->prdriver = columns[2] ? columns[2][0] : 0;
        info->prtr = columns[3] ? columns[3][0] : 0;
        info->prvend = columns[4] ? columns[4][0] : 0;
        found = 1;
    }
    fclose(printers);
    return found;
}

uint16_t PrinterCount(void)
{
    PrinterInfo info;
    uint16_t count = 0;
    while (readPrinter(count, &info))
        count++;
    return count;
}

PrinterInfo *GetPrtInfoByIndex(uint16_t index, PrinterInfo *info)
{
    return readPrinter(index, info) ? info : NULL;
}

int TCreateJob(Label *label, const char *description, const char *printer, int count, int batchSize,
               const char *formatName)
{
    PrinterInfo info;
    char line[4096];
    int index, jobs = 0, known = 0, i;
    FILE *spool;
    for (index = 0; !known && readPrinter(index, &info); index++)
        known = strcmp(info.name, printer) == 0;
    if (!known)
        return -6;
    spool = openHome("spool.txt", "a+");
    if (!spool)
        return -9;
    fprintf(spool, "%s\t%s\t%d\t%d\t%s\t%s\t%s", description, printer, count, batchSize, formatName,
            savedValue(label, 0, FID_JOBUSERID), savedValue(label, 0, FID_WHERE));
    for (i = 1; i < label->records; i++)
        if (label->values[i])
            fprintf(spool, "\t%s=%s", label->names[i], label->values[i]);
    fputc('\n', spool);
    rewind(spool);
    while (fgets(line, sizeof line, spool))
        jobs += strchr(line, '\n') != NULL;
    fclose(spool);
    return jobs;
}
