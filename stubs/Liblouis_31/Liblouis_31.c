/* Stand-in for Liblouis_31.dll, the device maker's native wrapper around liblouis that
 * 008_ntGrade2Liblouis/src/Translators.cs calls by DllImport. It exports the four Core* functions
 * with the signatures Translators.cs declares and hands each on to Debian's liblouis
 * (lou_translateString, lou_backTranslateString, lou_translate, lou_backTranslate).
 * Mono marshals the strings (no CharSet) as UTF-8 char*; liblouis wants 4-byte widechar, so text
 * is converted both ways here, and the byte typeform of the C# side is widened to liblouis'
 * unsigned short formtype and back. outlen counts characters; the UTF-8 result is cut to outlen
 * bytes and NUL-terminated (mono's StringBuilder buffer holds capacity + 1 bytes).
 * Built by 008_ntGrade2Liblouis/src/ntGrade2_Liblouis.csproj into bin/libLiblouis_31.so. */
#include <stdlib.h>
#include <string.h>
#include <liblouis/liblouis.h>

static widechar *from_utf8(const char *s, int *len)
{
	const unsigned char *p = (const unsigned char *)s;
	widechar *w = malloc((strlen(s) + 1) * sizeof(widechar));
	int n = 0;
	while (*p) {
		unsigned c = *p++;
		int more = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
		if (more) c &= 0x3F >> more;
		while (more-- && (*p & 0xC0) == 0x80) c = (c << 6) | (*p++ & 0x3F);
		w[n++] = c;
	}
	*len = n;
	return w;
}

static void to_utf8(const widechar *w, int len, char *out, int max)
{
	int n = 0, i;
	for (i = 0; i < len; i++) {
		unsigned c = w[i];
		int k = c < 0x80 ? 1 : c < 0x800 ? 2 : c < 0x10000 ? 3 : 4;
		if (n + k > max) break;
		if (k == 1) out[n++] = c;
		else {
			out[n++] = (k == 2 ? 0xC0 : k == 3 ? 0xE0 : 0xF0) | (c >> (6 * (k - 1)));
			while (--k) out[n++] = 0x80 | ((c >> (6 * (k - 1))) & 0x3F);
		}
	}
	out[n] = 0;
}

/* back 0 = forward (lou_translate), 1 = back (lou_backTranslate); typeform of NULL means none */
static int translate(int back, const char *table, const char *inbuf, char *outbuf, int outlen,
		unsigned char *typeform, int formtypePara, int *outputPos, int *inputPos, int *cursorPos,
		int mode)
{
	int inlen, len = outlen, i, ret, tflen;
	widechar *in = from_utf8(inbuf, &inlen);
	widechar *out = calloc(outlen + 1, sizeof(widechar));
	tflen = back ? outlen : inlen;
	formtype *tf = NULL;
	if (typeform || formtypePara) {
		tf = calloc(tflen + 1, sizeof(formtype));
		for (i = 0; i < tflen; i++) tf[i] = typeform ? (back ? 0 : typeform[i]) : formtypePara;
	}
	if (back)
		ret = lou_backTranslate(table, in, &inlen, out, &len, tf, NULL, outputPos, inputPos, cursorPos, mode);
	else
		ret = lou_translate(table, in, &inlen, out, &len, tf, NULL, outputPos, inputPos, cursorPos, mode);
	if (ret) {
		to_utf8(out, len, outbuf, outlen);
		if (back && typeform)
			for (i = 0; i < len; i++) typeform[i] = (unsigned char)tf[i];
	}
	free(in);
	free(out);
	free(tf);
	return ret;
}

int CoreTranslateStringWithParams(const char *table, const char *inbuf, char *outbuf, int outlen,
		int formtypePara, int modePara)
{
	return translate(0, table, inbuf, outbuf, outlen, NULL, formtypePara, NULL, NULL, NULL, modePara);
}

int CoreBackTranslateStringWithParams(const char *table, const char *inbuf, char *outbuf, int outlen,
		int formtypePara, int modePara)
{
	return translate(1, table, inbuf, outbuf, outlen, NULL, formtypePara, NULL, NULL, NULL, modePara);
}

int CoreForwardTranslate(const char *table, const char *inbuf, char *outbuf, int outlen,
		unsigned char *typeform, int *outputPos, int *inputPos, int *cursorPos, int mode)
{
	return translate(0, table, inbuf, outbuf, outlen, typeform, 0, outputPos, inputPos, cursorPos, mode);
}

int CoreBackTranslate(const char *table, const char *inbuf, char *outbuf, int outlen,
		unsigned char *typeform, int *outputPos, int *inputPos, int *cursorPos, int mode)
{
	return translate(1, table, inbuf, outbuf, outlen, typeform, 0, outputPos, inputPos, cursorPos, mode);
}
