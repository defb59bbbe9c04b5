/* Stand-in for the Windows IME calls (Imm32.DLL, User32.DLL) that CTextConv.Kanji2Hira makes.
 * The reverse conversion is done for real with libmecab and the ipadic dictionary: each word's
 * katakana reading becomes hiragana, and words without a reading keep their surface.
 * Strings are UTF-8, as Mono passes ANSI strings. Mono reaches this library through the
 * dllmaps in Text2ePub.exe.config. */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <mecab.h>

/* CANDIDATELIST with one candidate; the reading follows the header at dwOffset[0]. */
typedef struct {
    uint32_t dwSize, dwStyle, dwCount, dwSelection, dwPageStart, dwPageSize, dwOffset[1];
} CANDIDATELIST;

#define IME_CAND_READ 1
#define GCL_REVERSECONVERSION 2

/* The input context is a MeCab tagger; NULL (no dictionary) means no IME. */
void *ImmGetContext(void *hwnd)
{
    (void)hwnd;
    return mecab_new2("");
}

int ImmReleaseContext(void *hwnd, void *himc)
{
    (void)hwnd;
    if (himc) mecab_destroy((mecab_t *)himc);
    return 1;
}

/* The Japanese keyboard layout (language 0x0411). */
void *GetKeyboardLayout(int idThread)
{
    (void)idThread;
    return (void *)(uintptr_t)0x04110411;
}

/* Appends s[0..n) to out, turning katakana ァ..ン (U+30A1..U+30F3) into hiragana. */
static size_t put_hira(char *out, size_t o, const char *s, size_t n)
{
    size_t i = 0;
    while (i < n) {
        const unsigned char *p = (const unsigned char *)s + i;
        if (i + 2 < n && p[0] == 0xE3 && (p[1] == 0x82 || p[1] == 0x83)) {
            unsigned cp = ((p[0] & 0x0F) << 12) | ((p[1] & 0x3F) << 6) | (p[2] & 0x3F);
            if (cp >= 0x30A1 && cp <= 0x30F3) {
                cp -= 0x60;
                out[o++] = (char)0xE3;
                out[o++] = (char)(0x80 | ((cp >> 6) & 0x3F));
                out[o++] = (char)(0x80 | (cp & 0x3F));
                i += 3;
                continue;
            }
        }
        out[o++] = s[i++];
    }
    return o;
}

/* The hiragana reading of src, malloc'd; the spaces MeCab skips between words are kept. */
static char *reading(mecab_t *m, const char *src)
{
    const mecab_node_t *node = mecab_sparse_tonode(m, src);
    size_t cap = 4 * strlen(src) + 1, o = 0;
    char *out;
    if (!node) return NULL;
    for (const mecab_node_t *n = node; n; n = n->next)
        if (n->stat != MECAB_BOS_NODE && n->stat != MECAB_EOS_NODE)
            cap += strlen(n->feature);
    out = malloc(cap);
    if (!out) return NULL;
    for (; node; node = node->next) {
        if (node->stat == MECAB_BOS_NODE || node->stat == MECAB_EOS_NODE) continue;
        size_t sp = node->rlength - node->length;
        memcpy(out + o, node->surface - sp, sp);
        o += sp;
        /* ipadic features: 品詞,細分類1,細分類2,細分類3,活用型,活用形,原形,読み,発音 */
        const char *f = node->feature;
        int field = 0;
        while (*f && field < 7) if (*f++ == ',') field++;
        size_t len = strcspn(f, ",");
        if (field == 7 && len > 0 && !(len == 1 && *f == '*'))
            o = put_hira(out, o, f, len);
        else
            o = put_hira(out, o, node->surface, node->length);
    }
    out[o] = '\0';
    return out;
}

/* With no buffer (or size 0) returns the size needed; otherwise fills lpDst. The size leaves
 * three spare zero bytes after the reading's NUL, which the caller's decoding reaches into. */
uint32_t ImmGetConversionList(void *hKL, void *hIMC, const char *lpSrc, CANDIDATELIST *lpDst,
                              uint32_t dwBufLen, uint32_t uFlag)
{
    (void)hKL;
    if (!hIMC || !lpSrc || uFlag != GCL_REVERSECONVERSION) return 0;
    char *r = reading((mecab_t *)hIMC, lpSrc);
    if (!r) return 0;
    size_t len = strlen(r);
    uint32_t need = (uint32_t)(sizeof(CANDIDATELIST) + len + 1 + 3);
    if (lpDst && dwBufLen > 0) {
        if (dwBufLen < need) { free(r); return 0; }
        memset(lpDst, 0, need);
        lpDst->dwSize = need;
        lpDst->dwStyle = IME_CAND_READ;
        lpDst->dwCount = 1;
        lpDst->dwSelection = 0;
        lpDst->dwPageStart = 0;
        lpDst->dwPageSize = 1;
        lpDst->dwOffset[0] = sizeof(CANDIDATELIST);
        memcpy((char *)lpDst + sizeof(CANDIDATELIST), r, len + 1);
    }
    free(r);
    return need;
}
