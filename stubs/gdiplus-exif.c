/*
 * Stand-in for the metadata part of Windows GDI+, which Debian's libgdiplus lacks.
 *
 * A shared library that wraps libgdiplus: Mono's System.Drawing is pointed at it through a dllmap
 * (mono.config, made by the Makefile), and every call it does not define here goes on to
 * libgdiplus, a needed library of this one. It defines only what changes:
 * - saving an image to a JPEG file also writes its property items as an EXIF APP1 segment, built
 *   with libexif: tags 0 to 31 into the GPS IFD, Exif tags into the Exif IFD, the rest into IFD 0,
 *   20507 as the thumbnail and 20521 as its orientation; other items from 20480 to 24575 (GDI+'s
 *   own) are left out;
 * - loading a JPEG file reports its EXIF as GDI+ does, values in little-endian order (the
 *   thumbnail as 20507 and its orientation as 20521), and adds items 20624 and 20625 with the
 *   luminance and chrominance quantisation tables read from the file's DQT segments;
 * - turning or flipping an image first selects its frame again, which drops the drawing surface
 *   that libgdiplus would otherwise free twice for a loaded JPEG that was drawn on or from.
 */
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <libexif/exif-data.h>

typedef int GpStatus;
typedef struct { uint32_t id; uint32_t length; uint16_t type; void *value; } PropertyItem;
typedef struct { uint32_t d1; uint16_t d2, d3; uint8_t d4[8]; } Guid;

static const Guid page_dimension = { 0x7462dc86, 0x6180, 0x4c7e, { 0x8e, 0x3f, 0xee, 0x73, 0x33, 0xa7, 0xa4, 0x83 } };
static const Guid jpeg_encoder = { 0x557cf401, 0x1a04, 0x11d3, { 0x9a, 0x73, 0, 0, 0xf8, 0x1e, 0xf3, 0x2e } };

GpStatus GdipGetPropertyCount (void *image, uint32_t *count);
GpStatus GdipGetPropertyIdList (void *image, uint32_t count, uint32_t *list);
GpStatus GdipRemovePropertyItem (void *image, uint32_t id);
GpStatus GdipGetPropertySize (void *image, uint32_t *size, uint32_t *count);
GpStatus GdipGetAllPropertyItems (void *image, uint32_t size, uint32_t count, PropertyItem *items);
GpStatus GdipSetPropertyItem (void *image, const PropertyItem *item);
GpStatus GdipImageSelectActiveFrame (void *image, const Guid *dimension, uint32_t index);

/* The libgdiplus function of the same name. */
static void *
real (const char *name)
{
	static void *libgdiplus;
	if (!libgdiplus)
		libgdiplus = dlopen ("libgdiplus.so.0", RTLD_LAZY);
	return dlsym (libgdiplus, name);
}

/* A WCHAR (UTF-16) path as UTF-8. */
static char *
utf8 (const uint16_t *w)
{
	size_t n = 0;
	while (w[n])
		n++;
	char *s = malloc (n * 3 + 1), *p = s;
	for (size_t i = 0; i < n; i++) {
		uint32_t c = w[i];
		if (c >= 0xd800 && c < 0xdc00 && i + 1 < n)
			c = 0x10000 + ((c - 0xd800) << 10) + (w[++i] - 0xdc00);
		if (c < 0x80) {
			*p++ = c;
		} else if (c < 0x800) {
			*p++ = 0xc0 | c >> 6;
			*p++ = 0x80 | (c & 63);
		} else if (c < 0x10000) {
			*p++ = 0xe0 | c >> 12;
			*p++ = 0x80 | (c >> 6 & 63);
			*p++ = 0x80 | (c & 63);
		} else {
			*p++ = 0xf0 | c >> 18;
			*p++ = 0x80 | (c >> 12 & 63);
			*p++ = 0x80 | (c >> 6 & 63);
			*p++ = 0x80 | (c & 63);
		}
	}
	*p = 0;
	return s;
}

static unsigned char *
read_all (const char *path, long *size)
{
	FILE *f = fopen (path, "rb");
	if (!f)
		return NULL;
	fseek (f, 0, SEEK_END);
	*size = ftell (f);
	rewind (f);
	unsigned char *data = malloc (*size);
	if (fread (data, 1, *size, f) != (size_t) *size)
		*size = 0;
	fclose (f);
	return data;
}

static void
put (void *image, uint32_t id, uint16_t type, uint32_t length, void *value)
{
	PropertyItem item = { id, length, type, value };
	GdipSetPropertyItem (image, &item);
}

static void
put_entry (ExifEntry *entry, void *image)
{
	put (image, entry->tag, entry->format, entry->size, entry->data);
}

/* Replaces libgdiplus's items, which keep the file's byte order and mix in IFD 1 and the
 * interoperability IFD, with the items GDI+ reports, then adds the quantisation tables. */
static void
report_items (void *image, const char *path)
{
	long size = 0;
	unsigned char *data = read_all (path, &size);
	if (!data || size < 4 || data[0] != 0xff || data[1] != 0xd8) {
		free (data);
		return;
	}
	ExifData *ed = exif_data_new ();
	exif_data_unset_option (ed, EXIF_DATA_OPTION_IGNORE_UNKNOWN_TAGS);
	exif_data_unset_option (ed, EXIF_DATA_OPTION_FOLLOW_SPECIFICATION);
	exif_data_load_data (ed, data, size);
	exif_data_set_byte_order (ed, EXIF_BYTE_ORDER_INTEL);
	uint32_t count = 0;
	GdipGetPropertyCount (image, &count);
	uint32_t *ids = malloc (sizeof (uint32_t) * (count + 1));
	GdipGetPropertyIdList (image, count, ids);
	for (uint32_t i = 0; i < count; i++)
		GdipRemovePropertyItem (image, ids[i]);
	free (ids);
	exif_content_foreach_entry (ed->ifd[EXIF_IFD_0], put_entry, image);
	exif_content_foreach_entry (ed->ifd[EXIF_IFD_EXIF], put_entry, image);
	exif_content_foreach_entry (ed->ifd[EXIF_IFD_GPS], put_entry, image);
	ExifEntry *orientation = exif_content_get_entry (ed->ifd[EXIF_IFD_1], EXIF_TAG_ORIENTATION);
	if (orientation)
		put (image, 20521, orientation->format, orientation->size, orientation->data);
	if (ed->size)
		put (image, 20507, EXIF_FORMAT_BYTE, ed->size, ed->data);
	exif_data_unref (ed);

	/* DQT segments until the scan: each holds tables of 64 values, of one or two bytes. */
	for (long at = 2; at + 4 <= size && data[at] == 0xff && data[at + 1] != 0xda;) {
		long length = data[at + 2] << 8 | data[at + 3], end = at + 2 + length;
		for (long t = at + 4; data[at + 1] == 0xdb && t < end && end <= size;) {
			int wide = data[t] >> 4, table = data[t] & 15;
			uint16_t values[64];
			for (int k = 0; k < 64; k++)
				values[k] = wide ? data[t + 1 + 2 * k] << 8 | data[t + 2 + 2 * k] : data[t + 1 + k];
			if (table < 2)
				put (image, 20624 + table, EXIF_FORMAT_SHORT, sizeof values, values);
			t += 1 + 64 * (wide + 1);
		}
		at = end;
	}
	free (data);
}

/* Loads through the libgdiplus function of that name, then reports the items as GDI+ does. */
static GpStatus
load (const char *name, const uint16_t *file, void **image)
{
	GpStatus (*real_load) (const uint16_t *, void **) = real (name);
	GpStatus status = real_load (file, image);
	if (status == 0) {
		char *path = utf8 (file);
		report_items (*image, path);
		free (path);
	}
	return status;
}

GpStatus
GdipLoadImageFromFile (const uint16_t *file, void **image)
{
	return load ("GdipLoadImageFromFile", file, image);
}

GpStatus
GdipCreateBitmapFromFile (const uint16_t *file, void **bitmap)
{
	return load ("GdipCreateBitmapFromFile", file, bitmap);
}

/* The image's property items as an EXIF block, "Exif\0\0" first; NULL when there are none. */
static unsigned char *
build_exif (void *image, unsigned int *size)
{
	uint32_t total = 0, count = 0, entries = 0;
	GdipGetPropertySize (image, &total, &count);
	if (count == 0)
		return NULL;
	PropertyItem *items = malloc (total);
	GdipGetAllPropertyItems (image, total, count, items);
	ExifData *ed = exif_data_new ();
	exif_data_set_byte_order (ed, EXIF_BYTE_ORDER_INTEL);
	for (uint32_t i = 0; i < count; i++) {
		PropertyItem *p = &items[i];
		uint32_t id = p->id;
		if (id == 20507) {
			ed->data = malloc (p->length);
			memcpy (ed->data, p->value, p->length);
			ed->size = p->length;
			entries++;
			continue;
		}
		/* GDI+'s own items, and the offsets that libexif writes itself. */
		if ((id >= 20480 && id <= 24575 && id != 20521) || id == EXIF_TAG_EXIF_IFD_POINTER
		    || id == EXIF_TAG_GPS_INFO_IFD_POINTER || id == EXIF_TAG_INTEROPERABILITY_IFD_POINTER
		    || id == EXIF_TAG_JPEG_INTERCHANGE_FORMAT || id == EXIF_TAG_JPEG_INTERCHANGE_FORMAT_LENGTH
		    || exif_format_get_size (p->type) == 0)
			continue;
		ExifIfd ifd = id == 20521 ? EXIF_IFD_1 : id <= 31 ? EXIF_IFD_GPS
			: exif_tag_get_name_in_ifd (id, EXIF_IFD_EXIF) ? EXIF_IFD_EXIF : EXIF_IFD_0;
		ExifTag tag = id == 20521 ? EXIF_TAG_ORIENTATION : id;
		if (exif_content_get_entry (ed->ifd[ifd], tag))
			continue;
		ExifEntry *entry = exif_entry_new ();
		entry->tag = tag;
		entry->format = p->type;
		entry->size = p->length;
		entry->components = p->length / exif_format_get_size (p->type);
		entry->data = malloc (p->length);
		memcpy (entry->data, p->value, p->length);
		exif_content_add_entry (ed->ifd[ifd], entry);
		exif_entry_unref (entry);
		entries++;
	}
	free (items);
	unsigned char *exif = NULL;
	*size = 0;
	if (entries)
		exif_data_save_data (ed, &exif, size);
	exif_data_unref (ed);
	return exif;
}

GpStatus
GdipSaveImageToFile (void *image, const uint16_t *file, const Guid *encoder, const void *params)
{
	GpStatus (*save) (void *, const uint16_t *, const Guid *, const void *) = real ("GdipSaveImageToFile");
	GpStatus status = save (image, file, encoder, params);
	unsigned int size = 0;
	unsigned char *exif = status == 0 && memcmp (encoder, &jpeg_encoder, sizeof (Guid)) == 0
		? build_exif (image, &size) : NULL;
	/* An APP1 segment holds at most 65533 bytes. */
	if (exif && size + 2 <= 0xffff) {
		char *path = utf8 (file);
		long length = 0;
		unsigned char *jpeg = read_all (path, &length);
		/* After SOI and the JFIF APP0 segment, when there is one. */
		long at = 2;
		if (length > 6 && jpeg[2] == 0xff && jpeg[3] == 0xe0)
			at = 4 + (jpeg[4] << 8 | jpeg[5]);
		unsigned char marker[4] = { 0xff, 0xe1, (size + 2) >> 8, (size + 2) & 0xff };
		FILE *f = at <= length ? fopen (path, "wb") : NULL;
		if (f) {
			fwrite (jpeg, 1, at, f);
			fwrite (marker, 1, 4, f);
			fwrite (exif, 1, size, f);
			fwrite (jpeg + at, 1, length - at, f);
			fclose (f);
		}
		free (jpeg);
		free (path);
	}
	free (exif);
	return status;
}

GpStatus
GdipImageRotateFlip (void *image, int type)
{
	GpStatus (*rotate_flip) (void *, int) = real ("GdipImageRotateFlip");
	GdipImageSelectActiveFrame (image, &page_dimension, 0);
	return rotate_flip (image, type);
}
