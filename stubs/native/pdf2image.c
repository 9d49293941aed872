/* Plain stand-in for pdf2image.dll, the native Windows PDF-to-image converter (not to be had here).
 * Mono loads it as libpdf2image.so through the dllmap in MiraTix.dll.config; only the functions that
 * DornenoPdfFile.cs declares. It renders nothing: it reads the page objects of a PDF whose objects are
 * not packed in object streams (as iTextSharp writes them), in file order, for the page count, page
 * size (points, /Rotate 90 or 270 swaps them) and colour, and the converter writes blank white TIFF
 * images of the page size at the requested resolution (1 bit, 8 bit grey or 24 bit; uncompressed,
 * PackBits or CCITT G4). Other output formats are not written (result 2). */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static char *load(const char *name, long *len)
{
    FILE *f = fopen(name, "rb");
    char *buf = NULL;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    *len = ftell(f);
    fseek(f, 0, SEEK_SET);
    if (*len > 5 && (buf = calloc(*len + 1, 1)) && (fread(buf, 1, *len, f) != (size_t)*len || memcmp(buf, "%PDF-", 5)))
    {
        free(buf);
        buf = NULL;
    }
    fclose(f);
    return buf;
}

/* The object text of page n (1-based; n = 0 counts the pages into *count). */
static const char *find_page(const char *buf, long len, int n, int *count, const char **end)
{
    const char *p = buf;
    *count = 0;
    while ((p = memmem(p, len - (p - buf), "/Type", 5)))
    {
        const char *q = p + 5, *start = p;
        p = q;
        while (isspace((unsigned char)*q)) q++;
        if (strncmp(q, "/Page", 5) || isalnum((unsigned char)q[5])) continue;
        if (++*count != n) continue;
        while (start > buf && strncmp(start, "obj", 3)) start--;
        *end = memmem(q, len - (q - buf), "endobj", 6);
        if (!*end) *end = buf + len;
        return start;
    }
    return NULL;
}

static const char *find_in(const char *from, const char *to, const char *key)
{
    const char *p = memmem(from, to - from, key, strlen(key));
    return p ? p + strlen(key) : NULL;
}

/* Page size in points; 0 when the file is no PDF or has no such page. */
static int page_size(const char *name, int page, int *w, int *h)
{
    long len;
    int count;
    const char *end, *obj, *box;
    double x1, y1, x2, y2;
    char *buf = load(name, &len);
    *w = *h = 0;
    if (!buf) return 0;
    if ((obj = find_page(buf, len, page, &count, &end)))
    {
        box = find_in(obj, end, "/MediaBox");
        if (!box) box = find_in(buf, buf + len, "/MediaBox"); /* inherited: the first one in the file */
        if (box && sscanf(box, " [ %lf %lf %lf %lf", &x1, &y1, &x2, &y2) == 4)
        {
            const char *rot = find_in(obj, end, "/Rotate");
            int r = rot ? atoi(rot) % 360 : 0;
            *w = (int)(x2 - x1 + 0.5);
            *h = (int)(y2 - y1 + 0.5);
            if (r == 90 || r == 270 || r == -90 || r == -270) { int t = *w; *w = *h; *h = t; }
        }
    }
    free(buf);
    return *w > 0 && *h > 0;
}

int PDFToImageGetPageCount(const char *fileName)
{
    long len;
    int count = 0;
    const char *end;
    char *buf = load(fileName, &len);
    if (!buf) return 0;
    find_page(buf, len, 0, &count, &end);
    free(buf);
    return count;
}

int PDFToImageIsColorPDF(const char *fileName)
{
    long len;
    char *buf = load(fileName, &len);
    int colour = buf && (find_in(buf, buf + len, "/DeviceRGB") || find_in(buf, buf + len, "/DeviceCMYK")
                         || find_in(buf, buf + len, "/ICCBased") || find_in(buf, buf + len, "/CalRGB"));
    free(buf);
    return colour;
}

int PDFToImageGetPageWidth(const char *fileName, int page)
{
    int w, h;
    page_size(fileName, page, &w, &h);
    return w;
}

int PDFToImageGetPageHeight(const char *fileName, int page)
{
    int w, h;
    page_size(fileName, page, &w, &h);
    return h;
}

/* The registration code is taken and not checked. */
unsigned int PDFToImageSetCode(const char *regcode)
{
    return 0;
}

static void w16(FILE *f, unsigned v) { fputc(v & 255, f); fputc(v >> 8 & 255, f); }
static void w32(FILE *f, unsigned long v) { w16(f, v & 65535); w16(f, v >> 16 & 65535); }
static void tag(FILE *f, unsigned t, unsigned type, unsigned long n, unsigned long v)
{
    w16(f, t); w16(f, type); w32(f, n);
    if (type == 3 && n == 1) { w16(f, v); w16(f, 0); } else w32(f, v);
}

/* Appends one blank white page to a little-endian TIFF. *next is where the previous IFD's "next IFD"
 * offset goes; it is set to this IFD's. bits: 1 (white is zero), 8 (grey) or 24 (RGB). */
static void tiff_page(FILE *f, long *next, unsigned long w, unsigned long h, int bits, int compression, int dpi)
{
    unsigned long row = (w * bits + 7) / 8, y, n, i, data = ftell(f), extra;
    long ifd;
    int fill = bits == 1 ? 0 : 255;
    if (compression == 4) /* G4: each white row is one V0 code "1", then EOFB (two EOLs, 000000000001) */
        for (i = 0; i < h + 24; i += 8)
        {
            int b = 0, k;
            for (k = 0; k < 8; k++) b = b << 1 | (i + k < h || i + k == h + 11 || i + k == h + 23);
            fputc(b, f);
        }
    else
        for (y = 0; y < h; y++)
            for (n = row; n > 0;)
                if (compression != 32773) { fputc(fill, f); n--; }
                else { unsigned long k = n > 128 ? 128 : n; fputc((257 - k) & 255, f); fputc(fill, f); n -= k; }
    extra = ftell(f);
    w16(f, 8); w16(f, 8); w16(f, 8);                       /* BitsPerSample of RGB */
    w32(f, dpi); w32(f, 1);                                /* resolution, as a rational */
    ifd = ftell(f);
    w16(f, 12);
    tag(f, 256, 4, 1, w);
    tag(f, 257, 4, 1, h);
    tag(f, 258, 3, bits == 24 ? 3 : 1, bits == 24 ? extra : bits);
    tag(f, 259, 3, 1, compression);
    tag(f, 262, 3, 1, bits == 24 ? 2 : bits == 8 ? 1 : 0);
    tag(f, 273, 4, 1, data);
    tag(f, 277, 3, 1, bits == 24 ? 3 : 1);
    tag(f, 278, 4, 1, h);
    tag(f, 279, 4, 1, extra - data);
    tag(f, 282, 5, 1, extra + 6);
    tag(f, 283, 5, 1, extra + 6);
    tag(f, 296, 3, 1, 2);                                  /* inch */
    w32(f, 0);
    fseek(f, *next, SEEK_SET);
    w32(f, ifd);
    fseek(f, 0, SEEK_END);
    *next = ifd + 2 + 12 * 12;
}

/* Writes pages firstPage..lastPage as blank white TIFF images of each page's size at the given
 * resolution: into OutputName itself when multipage is 1, else one file a page named
 * "<OutputName without extension>NNNN<extension>". 0 when written. */
unsigned int PDFToImageConverter(const char *fileName, const char *outputName, void *userPassword, void *ownPassword,
                                 int xresolution, int yresolution, int bitcount, int compression, int quality,
                                 int grayscale, int multipage, int firstPage, int lastPage)
{
    const char *ext = strrchr(outputName, '.');
    int pages = PDFToImageGetPageCount(fileName), page, w, h;
    int bits = (bitcount <= 1 || compression == 4) ? 1 : (grayscale || bitcount == 8) ? 8 : 24;
    FILE *f = NULL;
    long next = 4;
    if (!ext || strchr(ext, '/') || (strcasecmp(ext, ".tif") && strcasecmp(ext, ".tiff"))) return 2;
    if (lastPage > pages) lastPage = pages;
    if (firstPage < 1 || firstPage > lastPage || xresolution <= 0 || yresolution <= 0) return 1;
    if (compression != 4 && compression != 32773) compression = 1;
    for (page = firstPage; page <= lastPage; page++)
    {
        if (!f)
        {
            char name[4096];
            if (multipage) snprintf(name, sizeof name, "%s", outputName);
            else snprintf(name, sizeof name, "%.*s%04d%s", (int)(ext - outputName), outputName, page, ext);
            if (!(f = fopen(name, "wb"))) return 3;
            fwrite("II*\0", 1, 4, f);
            w32(f, 0);
            next = 4;
        }
        page_size(fileName, page, &w, &h);
        tiff_page(f, &next, (unsigned long)w * xresolution / 72, (unsigned long)h * yresolution / 72, bits, compression, xresolution);
        if (!multipage) { fclose(f); f = NULL; }
    }
    if (f) fclose(f);
    return 0;
}
