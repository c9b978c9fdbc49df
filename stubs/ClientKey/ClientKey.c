/* Stand-in for ClientKey.DLL, the client's native key library (key files, encryption, signatures),
   with the functions modKey.vb calls and its return codes. Built by BClient.vbproj as
   libClientKey.so; BClient.exe.config maps ClientKey.DLL to it. Real RSA with OpenSSL (EVP):
   RSA-1024 keys, RSA-SHA256 signatures, encryption = RSA-wrapped AES-256-CBC key + data, signed by
   the sender over the owner text and the envelope.
   Key file (text, CRLF lines): 1) the owner text, cp866:
   "#KKKKKKKK ID=<client id>:<name>, Дата создания: dd.mm.yyyy г." (KKKKKKKK = key id);
   2) the key, Base64 of its DER (SubjectPublicKeyInfo or RSAPrivateKey);
   3) the check, hex of the first 16 bytes of SHA-256 over lines 1 and 2.
   Keys, signatures (ending in CRLF, one line of a document's Sign) and ciphertext are Base64 text;
   a key's fingerprint is 32 hex digits of SHA-256 over its public DER (given with a line end,
   which the callers cut off); ClientGEN makes the key id from its first 8. */
#include <openssl/evp.h>
#include <openssl/x509.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define EXPORT __attribute__((visibility("default")))
enum { OK = 0, FAILURE = 1, SIGN_NOT_OK = 2, KEY_SIGN_NOT_OK = 4, KEY_SECRET_NOT_OK = 5,
       DEST_OPEN_NOT_OK = 6, DEST_WRITE_NOT_OK = 7, SOURCE_OPEN_NOT_OK = 8, OWNER_NOT_OK = 9,
       SOURCE_TOO_SMALL = 10 };
enum { MAX_BUFFER = 1024, MAX_OWNER = 255, ANY = -1 };

static void hex(const unsigned char *b, int n, char *out)
{
    for (int i = 0; i < n; i++) sprintf(out + 2 * i, "%02X", b[i]);
}

/* Base64 of text that may carry line breaks; returns the byte count, or -1 */
static int b64dec(const char *in, int n, unsigned char **out)
{
    char *t = malloc(n + 1);
    int m = 0, r = -1;
    for (int i = 0; i < n; i++)
        if (in[i] && strchr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/=", in[i])) t[m++] = in[i];
    *out = malloc(m / 4 * 3 + 1);
    if (m > 0 && m % 4 == 0 && (r = EVP_DecodeBlock(*out, (unsigned char *)t, m)) >= 0)
        r -= (t[m - 1] == '=') + (t[m - 2] == '=');
    free(t);
    return r;
}

/* The key in Base64 text: public, private or (ANY) either */
static EVP_PKEY *key_get(const char *txt, int n, int priv)
{
    unsigned char *der;
    const unsigned char *p;
    EVP_PKEY *k = NULL;
    int m = b64dec(txt, n, &der);
    if (m > 0 && priv != 1) { p = der; k = d2i_PUBKEY(NULL, &p, m); }
    if (m > 0 && priv != 0 && !k) { p = der; k = d2i_AutoPrivateKey(NULL, &p, m); }
    free(der);
    return k;
}

static void digest(const void *a, int na, const void *b, int nb, unsigned char *md)
{
    EVP_MD_CTX *c = EVP_MD_CTX_new();
    EVP_DigestInit_ex(c, EVP_sha256(), NULL);
    EVP_DigestUpdate(c, a, na);
    EVP_DigestUpdate(c, b, nb);
    EVP_DigestFinal_ex(c, md, NULL);
    EVP_MD_CTX_free(c);
}

static void fingerprint(EVP_PKEY *k, char *out)
{
    unsigned char *der = NULL, md[32];
    int n = i2d_PUBKEY(k, &der);
    digest(der, n, "", 0, md);
    OPENSSL_free(der);
    hex(md, 16, out);
}

/* Signs or (sig given) verifies a and b together with RSA-SHA256 */
static int sign2(EVP_PKEY *k, const void *a, int na, const void *b, int nb, unsigned char *sig, size_t *ns, int verify)
{
    EVP_MD_CTX *c = EVP_MD_CTX_new();
    int ok = verify ? EVP_DigestVerifyInit(c, NULL, EVP_sha256(), NULL, k) > 0 && EVP_DigestVerifyUpdate(c, a, na) > 0
                      && EVP_DigestVerifyUpdate(c, b, nb) > 0 && EVP_DigestVerifyFinal(c, sig, *ns) == 1
                    : EVP_DigestSignInit(c, NULL, EVP_sha256(), NULL, k) > 0 && EVP_DigestSignUpdate(c, a, na) > 0
                      && EVP_DigestSignUpdate(c, b, nb) > 0 && EVP_DigestSignFinal(c, sig, ns) > 0;
    EVP_MD_CTX_free(c);
    return ok;
}

/* Reads a key file; the program's paths may use '\' */
static int key_file(const char *name, char *key, int *lenKey, char *owner, int *lenOwner, int *id, EVP_PKEY **pk, int priv)
{
    char path[4096], buf[8192], *l2, *l3, *e;
    unsigned char md[32];
    char chk[33];
    FILE *f;
    int n;
    snprintf(path, sizeof path, "%s", name);
    for (char *p = path; *p; p++) if (*p == '\\') *p = '/';
    if (!(f = fopen(path, "rb"))) return SOURCE_OPEN_NOT_OK;
    n = fread(buf, 1, sizeof buf - 1, f);
    fclose(f);
    buf[n] = 0;
    if (!(l2 = strstr(buf, "\r\n")) || !(l3 = strstr(l2 + 2, "\r\n")) || !(e = strstr(l3 + 2, "\r\n"))) return FAILURE;
    *l2 = 0; l2 += 2; *l3 = 0; l3 += 2; *e = 0;
    digest(buf, strlen(buf), l2, strlen(l2), md);
    hex(md, 16, chk);
    if (strcasecmp(chk, l3)) return SIGN_NOT_OK;
    n = strlen(buf);
    if (n == 0 || n > MAX_OWNER || !strchr(buf + 1, '=')) return OWNER_NOT_OK;
    if (strlen(l2) > MAX_BUFFER || !(*pk = key_get(l2, strlen(l2), priv))) return priv == 1 ? KEY_SECRET_NOT_OK : KEY_SIGN_NOT_OK;
    memcpy(owner, buf, n);
    *lenOwner = n;
    *id = atoi(strchr(buf + 1, '=') + 1);
    if (key) { *lenKey = strlen(l2); memcpy(key, l2, *lenKey + 1); }
    return OK;
}

static int read_key(const char *file, char *key, int *lenKey, char *owner, int *lenOwner, int *id, int priv)
{
    EVP_PKEY *k = NULL;
    int r = key_file(file, key, lenKey, owner, lenOwner, id, &k, priv);
    EVP_PKEY_free(k);
    return r;
}

EXPORT int ReadPublicKey(const char *file, char *key, int *lenKey, char *owner, int *lenOwner, int *id)
{
    return read_key(file, key, lenKey, owner, lenOwner, id, 0);
}

EXPORT int ReadPrivateKey(const char *file, char *key, int *lenKey, char *owner, int *lenOwner, int *id)
{
    return read_key(file, key, lenKey, owner, lenOwner, id, 1);
}

/* The fingerprint of a key file, with its owner and client id */
EXPORT int PrintKeyToFile(const char *file, char *sign, char *owner, int *lenOwner, int *id)
{
    EVP_PKEY *k = NULL;
    int r = key_file(file, NULL, NULL, owner, lenOwner, id, &k, ANY);
    if (r == OK) fingerprint(k, sign), strcpy(sign + 32, "\n");
    EVP_PKEY_free(k);
    return r;
}

/* The fingerprint of a key (public or private) given as text */
EXPORT int PrintKeyFromBuff(const char *key, char *sign)
{
    EVP_PKEY *k = key_get(key, strlen(key), ANY);
    if (!k) return KEY_SIGN_NOT_OK;
    fingerprint(k, sign);
    strcpy(sign + 32, "\n");
    EVP_PKEY_free(k);
    return OK;
}

/* dest holds lenSource * 30 + 1 bytes, as the callers allocate it */
static int put_text(const unsigned char *bin, int n, const char *tail, int lenSource, char *dest, int *lenDest)
{
    int len = (n + 2) / 3 * 4 + strlen(tail);
    if (len + 1 > lenSource * 30 + 1) return SOURCE_TOO_SMALL;
    EVP_EncodeBlock((unsigned char *)dest, bin, n);
    strcat(dest, tail);
    *lenDest = len;
    return OK;
}

EXPORT int SignRsaBuf(const unsigned char *src, int lenSource, char *dest, int *lenDest, const char *priv, int lenPriv)
{
    EVP_PKEY *k = key_get(priv, lenPriv, 1);
    unsigned char sig[1024];
    size_t ns = sizeof sig;
    int r = !k ? KEY_SECRET_NOT_OK : !sign2(k, src, lenSource, "", 0, sig, &ns, 0) ? FAILURE
          : put_text(sig, ns, "\r\n", lenSource, dest, lenDest);
    EVP_PKEY_free(k);
    return r;
}

EXPORT int DesignRsaBuf(const unsigned char *src, int lenSource, const char *sign, int lenSign, const char *pub, int lenPub)
{
    EVP_PKEY *k = key_get(pub, lenPub, 0);
    unsigned char *sig;
    int n = b64dec(sign, lenSign, &sig);
    size_t ns = n;
    int r = !k ? KEY_SIGN_NOT_OK : n > 0 && sign2(k, src, lenSource, "", 0, sig, &ns, 1) ? OK : SIGN_NOT_OK;
    free(sig);
    EVP_PKEY_free(k);
    return r;
}

/* Envelope: wrapped AES key | IV | ciphertext | sender's signature over the owner and all before it */
EXPORT int CodeRsaBuf_b(const unsigned char *src, int lenSource, char *dest, int *lenDest,
                        const char *priv, int lenPriv, const char *pub, int lenPub, const char *owner)
{
    EVP_PKEY *ks = key_get(priv, lenPriv, 1), *kr = key_get(pub, lenPub, 0);
    EVP_CIPHER_CTX *c = EVP_CIPHER_CTX_new();
    unsigned char *env = NULL, *ek[1];
    int ekl, l1, l2, r = !ks ? KEY_SECRET_NOT_OK : !kr ? KEY_SIGN_NOT_OK : FAILURE;
    size_t ns;
    if (r == FAILURE) {
        env = malloc(EVP_PKEY_get_size(kr) + 32 + lenSource + EVP_PKEY_get_size(ks));
        ek[0] = env;
        if (EVP_SealInit(c, EVP_aes_256_cbc(), ek, &ekl, env + EVP_PKEY_get_size(kr), &kr, 1) > 0
            && EVP_SealUpdate(c, env + ekl + 16, &l1, src, lenSource) > 0
            && EVP_SealFinal(c, env + ekl + 16 + l1, &l2) > 0
            && (ns = EVP_PKEY_get_size(ks), sign2(ks, owner, strlen(owner), env, ekl + 16 + l1 + l2, env + ekl + 16 + l1 + l2, &ns, 0)))
            r = put_text(env, ekl + 16 + l1 + l2 + ns, "", lenSource, dest, lenDest);
    }
    free(env);
    EVP_CIPHER_CTX_free(c);
    EVP_PKEY_free(ks);
    EVP_PKEY_free(kr);
    return r;
}

EXPORT int DecodeRsaBuf_b(const char *src, int lenSource, unsigned char *dest, int *lenDest,
                          const char *priv, int lenPriv, const char *pub, int lenPub, const char *owner)
{
    EVP_PKEY *kr = key_get(priv, lenPriv, 1), *ks = key_get(pub, lenPub, 0);
    EVP_CIPHER_CTX *c = EVP_CIPHER_CTX_new();
    unsigned char *env = NULL;
    int n = b64dec(src, lenSource, &env), ekl, l1, l2, r = !kr ? KEY_SECRET_NOT_OK : !ks ? KEY_SIGN_NOT_OK : FAILURE;
    size_t ns;
    if (r == FAILURE && n >= (ekl = EVP_PKEY_get_size(kr)) + 32 + (int)(ns = EVP_PKEY_get_size(ks))) {
        n -= ns;
        if (!sign2(ks, owner, strlen(owner), env, n, env + n, &ns, 1))
            r = SIGN_NOT_OK;
        else if (EVP_OpenInit(c, EVP_aes_256_cbc(), env, ekl, env + ekl, kr) > 0
                 && EVP_OpenUpdate(c, dest, &l1, env + ekl + 16, n - ekl - 16) > 0
                 && EVP_OpenFinal(c, dest + l1, &l2) > 0)
            r = OK, *lenDest = l1 + l2;
    }
    free(env);
    EVP_CIPHER_CTX_free(c);
    EVP_PKEY_free(kr);
    EVP_PKEY_free(ks);
    return r;
}
