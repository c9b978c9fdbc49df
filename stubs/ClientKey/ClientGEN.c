/* Stand-in for ClientGEN.EXE, the key generator the options run, built from ClientKey.c into the
   install folder as a native program. It makes an RSA key pair in ClientKey's key-file format:
     ClientGEN.EXE <client id> <owner name> [K|B|Snnn] [folder]
   K (default) PUBLIC_K.<id> + PRIVAT_K.<id>, the client's pair; B PUBLIC_B.<id> + PRIVAT_B.<id>,
   the bank's pair for that client; Snnn PUB_Snnn.<id> + PRI_Snnn.<id>, signer nnn's pair. Both
   files carry the owner text "#<key id> ID=<id>:<owner name>, Дата создания: <today> г." (the key id
   8 decimal digits from the fingerprint: the options compare it with a number) in
   cp866 (the name comes as UTF-8). Files go to the folder, else the current one. Exit code 0 when
   both are written. */
#include "ClientKey.c"
#include <iconv.h>
#include <time.h>

/* For ClientGEN: writes one key file */
static int key_write(const char *name, const char *owner, EVP_PKEY *k, int priv)
{
    unsigned char *der = NULL, md[32];
    char txt[2 * MAX_BUFFER], chk[33];
    int n = priv ? i2d_PrivateKey(k, &der) : i2d_PUBKEY(k, &der), ok;
    FILE *f;
    EVP_EncodeBlock((unsigned char *)txt, der, n);
    OPENSSL_free(der);
    digest(owner, strlen(owner), txt, strlen(txt), md);
    hex(md, 16, chk);
    if (!(f = fopen(name, "wb"))) return DEST_OPEN_NOT_OK;
    ok = fprintf(f, "%s\r\n%s\r\n%s\r\n", owner, txt, chk) > 0;
    return fclose(f) == 0 && ok ? OK : DEST_WRITE_NOT_OK;
}

int main(int argc, char **argv)
{
    char dir[2048], pub[2400], pri[2400], fp[33], date[16], utf[1024], owner[MAX_OWNER + 1] = "", *in = utf, *out = owner;
    const char *kind = argc > 3 ? argv[3] : "K";
    size_t nin, nout = MAX_OWNER;
    int id = argc > 2 ? atoi(argv[1]) : 0, r;
    time_t t = time(NULL);
    iconv_t cv = iconv_open("CP866", "UTF-8");
    EVP_PKEY *k;
    if (id <= 0 || !strchr("KBS", kind[0])) {
        fprintf(stderr, "ClientGEN.EXE <client id> <owner name> [K|B|Snnn] [folder]\n");
        return 1;
    }
    snprintf(dir, sizeof dir, "%s", argc > 4 ? argv[4] : ".");
    for (char *p = dir; *p; p++) if (*p == '\\') *p = '/';
    if (kind[0] == 'S') {
        snprintf(pub, sizeof pub, "%s/PUB_S%03d.%d", dir, atoi(kind + 1), id);
        snprintf(pri, sizeof pri, "%s/PRI_S%03d.%d", dir, atoi(kind + 1), id);
    } else {
        snprintf(pub, sizeof pub, "%s/PUBLIC_%c.%d", dir, kind[0], id);
        snprintf(pri, sizeof pri, "%s/PRIVAT_%c.%d", dir, kind[0], id);
    }
    if (!(k = EVP_PKEY_Q_keygen(NULL, NULL, "RSA", (size_t)1024))) return FAILURE;
    fingerprint(k, fp);
    strftime(date, sizeof date, "%d.%m.%Y", localtime(&t));
    fp[8] = 0;
    snprintf(utf, sizeof utf, "#%08lu ID=%d:%s, Дата создания: %s г.", strtoul(fp, NULL, 16) % 100000000, id, argv[2], date);
    nin = strlen(utf);
    if (iconv(cv, &in, &nin, &out, &nout) == (size_t)-1) {
        fprintf(stderr, "ClientGEN: owner text too long or not cp866: %s\n", utf);
        return OWNER_NOT_OK;
    }
    *out = 0;
    if ((r = key_write(pub, owner, k, 0)) || (r = key_write(pri, owner, k, 1))) fprintf(stderr, "ClientGEN: cannot write %s\n", pub);
    EVP_PKEY_free(k);
    return r;
}
