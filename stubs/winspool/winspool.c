/*
 * Stand-in for the Windows print spooler (winspool.drv) on Linux: the seven calls that
 * EZWeb.GodexPrinter imports, handed on to CUPS. Built as libwinspool.Drv.so, which Mono finds
 * beside the calling assembly. A handle is a number naming one open printer and the raw
 * document it has started, if any. Like a 64-bit Windows handle it needs all 64 bits: handles are
 * multiples of 2^32, so code that keeps only their low 32 bits sees zero.
 */
#include <cups/cups.h>
#include <stdlib.h>
#include <string.h>

typedef struct { const char *pDocName, *pOutputFile, *pDataType; } DOCINFOA;

typedef struct {
    long id;       /* 0: slot free */
    char *name;    /* CUPS destination */
    http_t *http;  /* connection of the started document, NULL when none */
    int job;
} printer;

static printer *printers;
static int nprinters;
static long next_id = 1L << 32;

static printer *find(long id)
{
    for (int i = 0; i < nprinters && id != 0; i++)
        if (printers[i].id == id)
            return &printers[i];
    return NULL;
}

int OpenPrinterA(const char *name, long *handle, void *defaults)
{
    (void)defaults;
    cups_dest_t *dest = name ? cupsGetNamedDest(CUPS_HTTP_DEFAULT, name, NULL) : NULL;
    if (!dest)
        return 0;
    cupsFreeDests(1, dest);
    printer *p = NULL;
    for (int i = 0; i < nprinters && !p; i++)
        if (printers[i].id == 0)
            p = &printers[i];
    if (!p) {
        printers = realloc(printers, ++nprinters * sizeof *printers);
        p = &printers[nprinters - 1];
    }
    p->id = next_id;
    next_id += 1L << 32;
    p->name = strdup(name);
    p->http = NULL;
    p->job = 0;
    *handle = p->id;
    return 1;
}

static int end_document(printer *p)
{
    int ok = cupsFinishDocument(p->http, p->name) == IPP_STATUS_OK;
    httpClose(p->http);
    p->http = NULL;
    return ok;
}

int ClosePrinter(long handle)
{
    printer *p = find(handle);
    if (!p)
        return 0;
    if (p->http)
        end_document(p);
    free(p->name);
    p->id = 0;
    return 1;
}

int StartDocPrinterA(long handle, int level, const DOCINFOA *info)
{
    (void)level;
    printer *p = find(handle);
    if (!p || p->http)
        return 0;
    const char *title = info && info->pDocName ? info->pDocName : "document";
    p->http = httpConnect2(cupsServer(), ippPort(), NULL, AF_UNSPEC, cupsEncryption(), 1, 30000, NULL);
    if (!p->http)
        return 0;
    p->job = cupsCreateJob(p->http, p->name, title, 0, NULL);
    if (p->job == 0 ||
        cupsStartDocument(p->http, p->name, p->job, title, CUPS_FORMAT_RAW, 1) != HTTP_STATUS_CONTINUE) {
        httpClose(p->http);
        p->http = NULL;
        return 0;
    }
    return 1;
}

int EndDocPrinter(long handle)
{
    printer *p = find(handle);
    return p && p->http && end_document(p);
}

/* A raw document has no pages: a page can be started and ended while a document is open. */
int StartPagePrinter(long handle)
{
    printer *p = find(handle);
    return p && p->http;
}

int EndPagePrinter(long handle)
{
    return StartPagePrinter(handle);
}

int WritePrinter(long handle, const void *bytes, int count, int *written)
{
    printer *p = find(handle);
    *written = 0;
    if (!p || !p->http || count < 0)
        return 0;
    if (count > 0 && cupsWriteRequestData(p->http, bytes, (size_t)count) != HTTP_STATUS_CONTINUE)
        return 0;
    *written = count;
    return 1;
}
