/*
 * Stand-in for ZendariaIO.dll, the Windows DLL that MiraLio.ZendariaXEnde.mZendariaXEnde calls (GetKeys,
 * EncryptBytes, DecryptBytes) when ZendariaFileIO writes and reads the program's own data files.
 * Written from those callers; the maker's keys and cipher are not known here and are not imitated:
 *  - GetKeys(name)             -> a key of this stand-in made from the name (UTF-16 in and out), one key, no "|".
 *  - EncryptBytes(hex, hexKey) -> hex of the bytes, each XORed with an RC4 stream of the key and shifted by its
 *                                 position; DecryptBytes undoes it, so what EncryptBytes gives DecryptBytes restores.
 * Strings go in and out as hex text (ANSI) of the same length, as mZendariaXEnde expects.
 * Built by 013_MiraLio/src/MiraLio.vbproj (gcc) into a shared library named ZendariaIO.dll next to the program.
 */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

static char *out_hex;
static uint16_t out_keys[32];

static int hexval(char c) {
    if (c >= '0' && c <= '9') return c - '0';
    if (c >= 'a' && c <= 'f') return c - 'a' + 10;
    if (c >= 'A' && c <= 'F') return c - 'A' + 10;
    return 0;
}

static size_t from_hex(const char *hex, unsigned char **bytes) {
    size_t n = hex ? strlen(hex) / 2 : 0, i;
    *bytes = malloc(n ? n : 1);
    for (i = 0; i < n; i++) (*bytes)[i] = (unsigned char)(hexval(hex[2 * i]) * 16 + hexval(hex[2 * i + 1]));
    return n;
}

static const char *to_hex(const unsigned char *b, size_t n) {
    static const char digits[] = "0123456789ABCDEF";
    size_t i;
    free(out_hex);
    out_hex = malloc(2 * n + 1);
    for (i = 0; i < n; i++) { out_hex[2 * i] = digits[b[i] >> 4]; out_hex[2 * i + 1] = digits[b[i] & 15]; }
    out_hex[2 * n] = 0;
    return out_hex;
}

/* RC4 key stream of the key bytes, one byte per data byte. */
static void key_stream(const unsigned char *key, size_t keylen, unsigned char *ks, size_t n) {
    unsigned char s[256], t;
    size_t i, k;
    unsigned j = 0;
    for (i = 0; i < 256; i++) s[i] = (unsigned char)i;
    for (i = 0; i < 256; i++) {
        j = (j + s[i] + (keylen ? key[i % keylen] : 0)) & 255;
        t = s[i]; s[i] = s[j]; s[j] = t;
    }
    i = 0; j = 0;
    for (k = 0; k < n; k++) {
        i = (i + 1) & 255; j = (j + s[i]) & 255;
        t = s[i]; s[i] = s[j]; s[j] = t;
        ks[k] = s[(s[i] + s[j]) & 255];
    }
}

static const char *transform(const char *hexStr, const char *hexPass, int encrypt) {
    unsigned char *data, *key, *ks;
    size_t n = from_hex(hexStr, &data), keylen = from_hex(hexPass, &key), i;
    const char *r;
    ks = malloc(n ? n : 1);
    key_stream(key, keylen, ks, n);
    for (i = 0; i < n; i++)
        data[i] = encrypt ? (unsigned char)((data[i] ^ ks[i]) + i) : (unsigned char)((unsigned char)(data[i] - i) ^ ks[i]);
    r = to_hex(data, n);
    free(data); free(key); free(ks);
    return r;
}

const char *EncryptBytes(const char *PBytesHEXStr, const char *PBytesHEXPass) { return transform(PBytesHEXStr, PBytesHEXPass, 1); }
const char *DecryptBytes(const char *PBytesHEXStr, const char *PBytesHEXPass) { return transform(PBytesHEXStr, PBytesHEXPass, 0); }

const uint16_t *GetKeys(const uint16_t *key) {
    /* FNV-1a over the UTF-16 units of the name, lower-cased for ASCII letters, written as "zio" + 16 hex digits. */
    static const char digits[] = "0123456789abcdef";
    uint64_t h = 1469598103934665603ULL;
    int i;
    for (; key && *key; key++) {
        uint16_t c = *key;
        if (c >= 'A' && c <= 'Z') c = (uint16_t)(c + 32);
        h ^= c; h *= 1099511628211ULL;
    }
    out_keys[0] = 'z'; out_keys[1] = 'i'; out_keys[2] = 'o';
    for (i = 0; i < 16; i++) out_keys[3 + i] = (uint16_t)digits[(h >> (60 - 4 * i)) & 15];
    out_keys[19] = 0;
    return out_keys;
}
