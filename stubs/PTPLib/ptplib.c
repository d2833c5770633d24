/*
 * STAND-IN for the native encryption engine PTPLib.DLL, not part of the product. The client
 * (006_VeldaVik/src/PTPFunctions.vb) declares the engine's functions; Mono loads this library for
 * "PTPLib.DLL" through the <dllmap> in VeldaVik.exe.config. It does the engine's work with
 * libcrypto, for the functions that the client calls and no others:
 * - A database per folder, all of it under <db>/Data.ptp/: interlock.ptp/identitycertificate.bin
 *   holds the owner (user id, set-up date, X25519 and Ed25519 public keys) and the private keys,
 *   encrypted with AES-256-CBC under a PBKDF2-SHA256 key from the password; InBox.ptp holds the
 *   other contacts, one exported contact record a line. A link data.ptp -> Data.ptp serves the
 *   client's lower-case spelling of the folder.
 * - .ptp files: readable head lines (Date, Time, Sender, File 1 Name, then a line starting
 *   "Secure" or "Signature") and a body, base64 (ASCII) or raw (binary), signed with the sender's
 *   Ed25519 key. Encrypted files take a key agreed with the recipient's X25519 key and the cipher
 *   chosen on the handle (CypherMax: ChaCha20, AES: AES-256-CBC, TDEA: 3DES-EDE-CBC), recorded in
 *   the file. Signed files are encrypted only under a pass phrase (PBKDF2). Public key files
 *   carry a user id and its keys; decrypting any file adds or updates the contact it names.
 * - The licence answers of a free registration: no paid licence can be registered.
 * Handles are small non-zero numbers; one lock serialises every call; no file stays open.
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <pthread.h>
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>
#include <openssl/crypto.h>
#include <openssl/evp.h>
#include <openssl/rand.h>

#define ITERATIONS 100000
#define MAXHANDLES 32
#define UIDSIZE 257
#define S(s) ((s) ? (s) : "")

enum { NOTREGISTERED = 2, REGISTERED = 3, NOTLOGGEDIN = 4, NOCONTACT = 5, BADHANDLE = 6, REFUSED = 7,
       BADFILE = 8, BADARGUMENT = 9, CRYPTOFAILED = 10, BADPASSWORD = 15, CANTREAD = 18,
       CANTWRITE = 29, OTHERPERSON = 49, KEYMISMATCH = 127, NOTFORYOU = 134, NEEDPASSPHRASE = 141,
       EXPIRED = 153 };
enum { ENCRYPTED = 1, SIGNED, MYKEY, OURKEY };  /* kinds of .ptp file */

typedef struct { int type; char uid[UIDSIZE], setup[9]; unsigned char x[32], ed[32]; } party;
typedef struct {
    int id, authed, binary, cipher;
    char root[4096];
    party *c; int n;                     /* c[0] is the owner once registered */
    unsigned char salt[16], check[32], iv[16], wrapped[80];
    unsigned char keys[64];              /* X25519 and Ed25519 private keys, once authenticated */
} db;
typedef struct { unsigned char *p; size_t n, cap, pos; int bad; } buf;
typedef struct {
    int kind, cipher, pass; party signer, subject;
    unsigned char recipient[32], ephemeral[32], salt[16], check[32], iv[16];
    char expiry[16], name[256]; const unsigned char *data; uint32_t len;
} ptp;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static db *dbs[MAXHANDLES];
static int lastid;
static char detail[1024];

static int fail(int code, const char *format, ...) {
    va_list a;
    va_start(a, format);
    vsnprintf(detail, sizeof detail, format, a);
    va_end(a);
    return code;
}

/* ---- byte buffers and encodings ---- */

static void put(buf *b, const void *s, size_t n) {
    if (b->n + n > b->cap) { b->cap = (b->n + n) * 2 + 64; b->p = realloc(b->p, b->cap); }
    if (n) memcpy(b->p + b->n, s, n);
    b->n += n;
}
static void put32(buf *b, uint32_t v) { unsigned char t[4] = { v >> 24, v >> 16, v >> 8, v }; put(b, t, 4); }
static void putstr(buf *b, const char *s) { put32(b, strlen(s)); put(b, s, strlen(s)); }
static void putf(buf *b, const char *format, ...) {
    char t[1024]; va_list a;
    va_start(a, format);
    int n = vsnprintf(t, sizeof t, format, a);
    va_end(a);
    put(b, t, n < (int)sizeof t ? n : (int)sizeof t - 1);
}
static const unsigned char *get(buf *b, void *d, size_t n) {
    if (b->bad || n > b->n - b->pos) { b->bad = 1; return NULL; }
    const unsigned char *s = b->p + b->pos;
    if (d) memcpy(d, s, n);
    b->pos += n;
    return s;
}
static uint32_t get32(buf *b) {
    unsigned char t[4] = { 0 };
    get(b, t, 4);
    return (uint32_t)t[0] << 24 | t[1] << 16 | t[2] << 8 | t[3];
}
static void getstr(buf *b, char *d, size_t size) {
    uint32_t n = get32(b);
    if (n >= size) b->bad = 1;
    get(b, d, b->bad ? 0 : n);
    d[b->bad ? 0 : n] = 0;
}
static void putparty(buf *b, const party *p) {
    unsigned char t = p->type;
    put(b, &t, 1); putstr(b, p->uid); putstr(b, p->setup); put(b, p->x, 32); put(b, p->ed, 32);
}
static void getparty(buf *b, party *p) {
    unsigned char t = 0;
    get(b, &t, 1); p->type = t;
    getstr(b, p->uid, sizeof p->uid); getstr(b, p->setup, sizeof p->setup);
    get(b, p->x, 32); get(b, p->ed, 32);
}
static void base64(buf *out, const unsigned char *p, size_t n, int wrap) {
    unsigned char line[68];
    for (size_t i = 0; i < n; i += 48) {
        put(out, line, EVP_EncodeBlock(line, p + i, n - i < 48 ? n - i : 48));
        if (wrap) put(out, "\r\n", 2);
    }
}
static int unbase64(const unsigned char *s, size_t n, buf *out) {
    unsigned char *t = malloc(n + 1), *o = malloc(n + 1);
    size_t k = 0;
    for (size_t i = 0; i < n; i++) if (!isspace(s[i])) t[k++] = s[i];
    int pad = (k > 0 && t[k - 1] == '=') + (k > 1 && t[k - 2] == '=');
    int m = k % 4 ? -1 : EVP_DecodeBlock(o, t, k);
    if (m >= pad) put(out, o, m - pad);
    free(t); free(o);
    return m >= pad;
}

/* ---- files and paths ---- */

/* Joins a and b, maps '\' to '/' and collapses "//". */
static void makepath(char *out, size_t size, const char *a, const char *b) {
    char t[8192];
    size_t j = 0;
    snprintf(t, sizeof t, b ? "%s/%s" : "%s", a, b);
    for (size_t i = 0; t[i] && j + 1 < size; i++) {
        char c = t[i] == '\\' ? '/' : t[i];
        if (!(c == '/' && j && out[j - 1] == '/')) out[j++] = c;
    }
    out[j] = 0;
}
/* The name after the last '/' or '\'. */
static const char *filename(const char *path) {
    const char *s = path;
    for (const char *t = path; *t; t++) if (*t == '/' || *t == '\\') s = t + 1;
    return s;
}
static void dbpath(db *d, char *out, const char *name) {
    char t[4200];
    snprintf(t, sizeof t, "Data.ptp/%s", name);
    makepath(out, 4096, d->root, t);
}
static int readfile(const char *path, buf *b) {
    unsigned char t[65536];
    size_t k;
    FILE *f = fopen(path, "rb");
    if (!f) return -1;
    while ((k = fread(t, 1, sizeof t, f)) > 0) put(b, t, k);
    int error = ferror(f);
    fclose(f);
    return error ? -1 : 0;
}
static int writefile(const char *path, const buf *b) {
    FILE *f = fopen(path, "wb");
    if (!f) return -1;
    size_t k = fwrite(b->p, 1, b->n, f);
    return fclose(f) == 0 && k == b->n ? 0 : -1;
}
static void give(unsigned char *d, int size, const char *s) {
    if (!d || size <= 0) return;
    size_t n = strlen(s) < (size_t)size ? strlen(s) : (size_t)size - 1;
    memcpy(d, s, n);
    d[n] = 0;
}
static void today(char *out, size_t size, const char *format) {
    time_t t = time(NULL);
    struct tm tm;
    localtime_r(&t, &tm);
    strftime(out, size, format, &tm);
}

/* ---- libcrypto ---- */

static int keypair(int type, unsigned char *private, unsigned char *public) {
    EVP_PKEY *k = NULL;
    EVP_PKEY_CTX *c = EVP_PKEY_CTX_new_id(type, NULL);
    size_t l = 32, m = 32;
    int ok = c && EVP_PKEY_keygen_init(c) > 0 && EVP_PKEY_keygen(c, &k) > 0
             && EVP_PKEY_get_raw_private_key(k, private, &l) > 0 && EVP_PKEY_get_raw_public_key(k, public, &m) > 0;
    EVP_PKEY_free(k); EVP_PKEY_CTX_free(c);
    return ok;
}
/* The file key: SHA-256 of the X25519 secret of private and peer, the ephemeral and the recipient key. */
static int agree(const unsigned char *private, const unsigned char *peer, const unsigned char *ephemeral,
                 const unsigned char *recipient, unsigned char *key) {
    unsigned char s[96];
    size_t l = 32;
    EVP_PKEY *a = EVP_PKEY_new_raw_private_key(EVP_PKEY_X25519, NULL, private, 32);
    EVP_PKEY *b = EVP_PKEY_new_raw_public_key(EVP_PKEY_X25519, NULL, peer, 32);
    EVP_PKEY_CTX *c = a ? EVP_PKEY_CTX_new(a, NULL) : NULL;
    int ok = b && c && EVP_PKEY_derive_init(c) > 0 && EVP_PKEY_derive_set_peer(c, b) > 0 && EVP_PKEY_derive(c, s, &l) > 0;
    memcpy(s + 32, ephemeral, 32); memcpy(s + 64, recipient, 32);
    ok = ok && EVP_Digest(s, 96, key, NULL, EVP_sha256(), NULL);
    EVP_PKEY_CTX_free(c); EVP_PKEY_free(a); EVP_PKEY_free(b);
    return ok;
}
static int signature(const unsigned char *key, const unsigned char *m, size_t n, unsigned char *sig, int verify) {
    EVP_PKEY *k = verify ? EVP_PKEY_new_raw_public_key(EVP_PKEY_ED25519, NULL, key, 32)
                         : EVP_PKEY_new_raw_private_key(EVP_PKEY_ED25519, NULL, key, 32);
    EVP_MD_CTX *c = EVP_MD_CTX_new();
    size_t l = 64;
    int ok = k && c && (verify ? EVP_DigestVerifyInit(c, NULL, NULL, NULL, k) > 0 && EVP_DigestVerify(c, sig, 64, m, n) == 1
                               : EVP_DigestSignInit(c, NULL, NULL, NULL, k) > 0 && EVP_DigestSign(c, sig, &l, m, n) > 0);
    EVP_MD_CTX_free(c); EVP_PKEY_free(k);
    return ok;
}
/* Cipher 1 is CypherMax, 2 AES, 3 TDEA. out has room for n + 16 bytes; returns its length or -1. */
static int runcipher(int cipher, int encrypt, const unsigned char *key, const unsigned char *iv,
                 const unsigned char *in, int n, unsigned char *out) {
    const EVP_CIPHER *e = cipher == 1 ? EVP_chacha20() : cipher == 2 ? EVP_aes_256_cbc() : cipher == 3 ? EVP_des_ede3_cbc() : NULL;
    EVP_CIPHER_CTX *c = EVP_CIPHER_CTX_new();
    int l = 0, m = 0;
    int ok = e && c && EVP_CipherInit_ex(c, e, NULL, key, iv, encrypt) > 0 && EVP_CipherUpdate(c, out, &l, in, n) > 0
             && EVP_CipherFinal_ex(c, out + l, &m) > 0;
    EVP_CIPHER_CTX_free(c);
    return ok ? l + m : -1;
}
/* 32 bytes of key and 32 of check value from a password or pass phrase. */
static void stretch(const char *password, const unsigned char *salt, unsigned char *out) {
    PKCS5_PBKDF2_HMAC(password, strlen(password), salt, 16, ITERATIONS, EVP_sha256(), 64, out);
}
static void identitycode(const party *p, char *out, size_t size) {
    unsigned char h[32], k[64];
    memcpy(k, p->x, 32); memcpy(k + 32, p->ed, 32);
    EVP_Digest(k, 64, h, NULL, EVP_sha256(), NULL);
    snprintf(out, size, "%02X%02X-%02X%02X-%02X%02X-%02X%02X-%02X%02X", h[0], h[1], h[2], h[3], h[4], h[5], h[6], h[7], h[8], h[9]);
}

/* ---- the database ---- */

static db *find(int h) {
    for (int i = 0; i < MAXHANDLES; i++) if (dbs[i] && dbs[i]->id == h) return dbs[i];
    return NULL;
}
/* The handle's database, registered and with its password checked. */
static int ready(int h, db **d) {
    if (!(*d = find(h))) return fail(BADHANDLE, "Handle %d is not open", h);
    if (!(*d)->n) return fail(NOTREGISTERED, "No user is registered in %s", (*d)->root);
    if (!(*d)->authed) return fail(NOTLOGGEDIN, "The password of %s has not been checked", (*d)->root);
    return 0;
}
static party *contact(db *d, const char *uid) {
    for (int i = 0; i < d->n; i++) if (!strcasecmp(d->c[i].uid, uid)) return &d->c[i];
    return NULL;
}
static void add(db *d, const party *p) {
    d->c = realloc(d->c, (d->n + 1) * sizeof *d->c);
    d->c[d->n++] = *p;
}
static int samekeys(const party *a, const party *b) { return !memcmp(a->x, b->x, 32) && !memcmp(a->ed, b->ed, 32); }
static void record(const party *p, buf *out) {
    buf b = { 0 };
    putparty(&b, p);
    base64(out, b.p, b.n, 0);
    free(b.p);
}
static int unrecord(const unsigned char *s, size_t n, party *p) {
    buf b = { 0 };
    int ok = unbase64(s, n, &b);
    if (ok) getparty(&b, p);
    ok = ok && !b.bad && b.pos == b.n;
    free(b.p);
    return ok;
}
static int savecontacts(db *d) {
    char path[4096];
    buf b = { 0 };
    for (int i = 1; i < d->n; i++) { record(&d->c[i], &b); put(&b, "\r\n", 2); }
    dbpath(d, path, "InBox.ptp");
    int error = writefile(path, &b);
    free(b.p);
    return error ? fail(CANTWRITE, "Cannot write %s", path) : 0;
}
/* Protects the private keys with the password and writes the identity file. */
static int protect(db *d, const char *password) {
    char path[4096];
    unsigned char k[64];
    buf b = { 0 };
    RAND_bytes(d->salt, 16); RAND_bytes(d->iv, 16);
    stretch(password, d->salt, k);
    memcpy(d->check, k + 32, 32);
    if (runcipher(2, 1, k, d->iv, d->keys, 64, d->wrapped) != 80) return fail(CRYPTOFAILED, "Cannot protect the keys");
    put(&b, "PTPI", 4); putparty(&b, &d->c[0]);
    put(&b, d->salt, 16); put(&b, d->check, 32); put(&b, d->iv, 16); put(&b, d->wrapped, 80);
    dbpath(d, path, "interlock.ptp/identitycertificate.bin");
    int error = writefile(path, &b);
    free(b.p);
    return error ? fail(CANTWRITE, "Cannot write %s", path) : 0;
}
/* The client checks for data.ptp/interlock.ptp/identitycertificate.bin and backs up Data.ptp;
   Linux tells the two apart, so data.ptp links to Data.ptp. An existing link makes this fail, harmlessly. */
static void alias(db *d) {
    char path[4096];
    makepath(path, sizeof path, d->root, "data.ptp");
    if (symlink("Data.ptp", path)) return;
}
/* Reads the database: no identity file means not registered. */
static int load(db *d) {
    char path[4096], magic[4] = { 0 };
    buf b = { 0 }, c = { 0 };
    party p;
    int rc = 0;
    dbpath(d, path, "interlock.ptp/identitycertificate.bin");
    if (readfile(path, &b)) { free(b.p); return 0; }
    get(&b, magic, 4); getparty(&b, &p);
    get(&b, d->salt, 16); get(&b, d->check, 32); get(&b, d->iv, 16); get(&b, d->wrapped, 80);
    if (b.bad || memcmp(magic, "PTPI", 4)) rc = fail(BADFILE, "%s is damaged", path);
    else {
        add(d, &p);
        alias(d);
        dbpath(d, path, "InBox.ptp");
        readfile(path, &c);
        for (size_t i = 0, e; i < c.n; i = e + 1) {
            for (e = i; e < c.n && c.p[e] != '\n'; e++) continue;
            if (e - i <= 2) continue;
            if (!unrecord(c.p + i, e - i, &p)) { rc = fail(BADFILE, "%s is damaged", path); break; }
            add(d, &p);
        }
    }
    free(b.p); free(c.p);
    return rc;
}

/* ---- .ptp files ---- */

/* Begins a file body: kind, cipher, pass phrase flag and the signer. */
static void begin(buf *b, int kind, int cipher, int pass, const party *signer) {
    unsigned char t[3] = { kind, cipher, pass };
    put(b, "PTP1", 4); put(b, t, 3); putparty(b, signer);
}
/* Signs the body and writes it to path after the head lines. */
static int emit(db *d, const char *path, int kind, int binary, const char *name, buf *body) {
    static const char *titles[] = { "", "PTP Encrypted File", "PTP Signed File", "PTP Public Key", "PTP Common Public Key" };
    char p[4096], when[64];
    unsigned char sig[64];
    buf out = { 0 };
    if (!signature(d->keys + 32, body->p, body->n, sig, 0)) return fail(CRYPTOFAILED, "Cannot sign");
    put(body, sig, 64);
    today(when, sizeof when, "Date: %d/%m/%Y\r\nTime: %H:%M:%S");
    putf(&out, "%s\r\n%s\r\nSender: %s\r\n", titles[kind], when, d->c[0].uid);
    if (name) putf(&out, "File 1 Name: %s\r\n", name);
    putf(&out, "%s %s\r\n", kind == ENCRYPTED ? "Secure" : "Signature", binary ? "Binary" : "ASCII");
    if (binary) put(&out, body->p, body->n); else base64(&out, body->p, body->n, 1);
    makepath(p, sizeof p, path, NULL);
    int error = writefile(p, &out);
    free(out.p);
    return error ? fail(CANTWRITE, "Cannot write %s", p) : 0;
}
/* Adds expiry, name and the source file's content (encrypted under key unless key is NULL), then emits. */
static int seal(db *d, const char *dest, const char *source, int kind, int cipher, const unsigned char *key,
                const char *expiry, buf *b) {
    char p[4096];
    unsigned char iv[16];
    buf in = { 0 };
    int rc = 0;
    makepath(p, sizeof p, source, NULL);
    if (readfile(p, &in)) rc = fail(CANTREAD, "Cannot read %s", p);
    else {
        const char *name = filename(p);
        unsigned char *data = malloc(in.n + 16);
        int n = in.n;
        RAND_bytes(iv, 16);
        if (key) n = runcipher(cipher, 1, key, iv, in.p, in.n, data); else if (n) memcpy(data, in.p, n);
        putstr(b, expiry); putstr(b, name); put(b, iv, 16); put32(b, n); put(b, data, n < 0 ? 0 : n);
        rc = n < 0 ? fail(CRYPTOFAILED, "Cannot encrypt %s", p) : emit(d, dest, kind, d->binary, name, b);
        free(data);
    }
    free(in.p);
    return rc;
}
/* Finds the body after the "Secure ..." or "Signature ..." head line and verifies its signature. */
static int parse(buf *f, buf *b, ptp *m, int *binary) {
    char magic[4] = { 0 };
    unsigned char t[3] = { 0 };
    size_t i = 0, e, line = 0;
    for (; i < f->n && line < 12; i = e + 1, line++) {
        for (e = i; e < f->n && f->p[e] != '\n'; e++) continue;
        if (e - i > 6 && (!memcmp(f->p + i, "Secure ", 7) || (e - i > 9 && !memcmp(f->p + i, "Signature ", 10)))) break;
    }
    if (i >= f->n || line == 12 || e >= f->n) return 0;
    *binary = memmem(f->p + i, e - i, "Binary", 6) != NULL;
    if (*binary) put(b, f->p + e + 1, f->n - e - 1); else if (!unbase64(f->p + e + 1, f->n - e - 1, b)) return 0;
    get(b, magic, 4); get(b, t, 3); getparty(b, &m->signer);
    m->kind = t[0]; m->cipher = t[1]; m->pass = t[2];
    m->subject = m->signer;
    if (m->kind == OURKEY) getparty(b, &m->subject);
    if (m->kind == ENCRYPTED) { get(b, m->recipient, 32); get(b, m->ephemeral, 32); }
    if (m->pass) { get(b, m->salt, 16); get(b, m->check, 32); }
    if (m->kind == ENCRYPTED || m->kind == SIGNED) {
        getstr(b, m->expiry, sizeof m->expiry); getstr(b, m->name, sizeof m->name); get(b, m->iv, 16);
        m->len = get32(b); m->data = get(b, NULL, m->len);
    }
    size_t signedlength = b->pos;
    const unsigned char *sig = get(b, NULL, 64);
    return !b->bad && b->pos == b->n && !memcmp(magic, "PTP1", 4) && m->kind >= ENCRYPTED && m->kind <= OURKEY
           && signature(m->signer.ed, b->p, signedlength, (unsigned char *)sig, 1);
}
/* Checks a parsed file against this database, writes its content to dest and updates the contact it names. */
static int unseal(db *d, const char *dest, ptp *m, int binary, const char *passphrase, unsigned char *uid, int uidsize,
                  int *change, int *filetype, int *idtype) {
    unsigned char k[64], *key = NULL;
    char now[16], p[4096];
    int rc = 0, changed = 0;
    *filetype = m->kind == MYKEY ? 1 : m->kind == ENCRYPTED ? 2 + binary : m->kind == SIGNED ? 4 + binary + 2 * m->pass : 8 + binary;
    give(uid, uidsize, m->subject.uid);
    if (m->pass) {
        if (!*passphrase) return fail(NEEDPASSPHRASE, "%s is signed with a pass phrase", m->name);
        stretch(passphrase, m->salt, key = k);
        if (CRYPTO_memcmp(k + 32, m->check, 32)) return fail(NOTFORYOU, "Wrong pass phrase for %s", m->name);
    }
    if (m->kind == ENCRYPTED) {
        if (memcmp(m->recipient, d->c[0].x, 32)) return fail(NOTFORYOU, "%s was encrypted for another key", m->name);
        if (!agree(d->keys, m->ephemeral, m->ephemeral, d->c[0].x, key = k)) return fail(BADFILE, "Bad key in %s", m->name);
    }
    party *c = contact(d, m->subject.uid), named = m->subject;
    named.type = m->kind == OURKEY;
    if (c && !samekeys(c, &named)) {
        if (m->kind == ENCRYPTED || m->kind == SIGNED)
            return fail(KEYMISMATCH, "The sender's key differs from the contact's key. Details. %s InBox.ptp", c->uid);
        if (c == d->c) return fail(OTHERPERSON, "%s is this database's owner with other keys", c->uid);
        changed = 2;
    } else if (!c) changed = 1;
    else if (m->kind == OURKEY && c->type != 1 && c != d->c) changed = 2;
    today(now, sizeof now, "%Y-%m-%d");
    if (*m->expiry && strcmp(now, m->expiry) > 0) return fail(EXPIRED, "%s expired on %s", m->name, m->expiry);
    if (m->data) {
        const char *name = filename(m->name);
        unsigned char *out = malloc(m->len + 16);
        int n = m->len;
        buf o = { 0 };
        if (key) n = runcipher(m->cipher, 0, key, m->iv, m->data, m->len, out); else if (n) memcpy(out, m->data, n);
        makepath(p, sizeof p, dest, name);
        o.p = out; o.n = n < 0 ? 0 : n;
        rc = n < 0 || !*name || !strcmp(name, ".") || !strcmp(name, "..") ? fail(BADFILE, "%s cannot be decrypted", m->name)
             : writefile(p, &o) ? fail(CANTWRITE, "Cannot write %s", p) : 0;
        free(out);
    }
    if (!rc && changed) {
        if (c) *c = named; else add(d, &named);
        rc = savecontacts(d);
        if (!rc) *change = changed;
    }
    if (idtype) *idtype = c ? c->type : named.type;
    return rc;
}
static int decryptfile(int h, const char *dest, const char *source, unsigned char *uid, int uidsize, int *change,
                       const char *passphrase, int *filetype, int *idtype) {
    db *d;
    char p[4096];
    buf f = { 0 }, b = { 0 };
    ptp m = { 0 };
    int rc = ready(h, &d), binary;
    makepath(p, sizeof p, source, NULL);
    if (rc) return rc;
    if (readfile(p, &f)) rc = fail(CANTREAD, "Cannot read %s", p);
    else if (!parse(&f, &b, &m, &binary)) rc = fail(BADFILE, "%s is not a PTP file or has been altered", p);
    else rc = unseal(d, dest, &m, binary, passphrase, uid, uidsize, change, filetype, idtype);
    free(f.p); free(b.p);
    return rc;
}
static int encryptfile(int h, const char *dest, const char *source, const char *uid, const char *expiry) {
    db *d;
    unsigned char ephemeral[32], public[32], key[32];
    buf b = { 0 };
    int rc = ready(h, &d);
    if (rc) return rc;
    party *to = contact(d, uid);
    if (!to) return fail(NOCONTACT, "No contact %s", uid);
    for (int i = 0; expiry[0] && i < 11; i++)
        if (i == 10 ? expiry[i] != 0 : i == 4 || i == 7 ? expiry[i] != '-' : !isdigit((unsigned char)expiry[i]))
            return fail(BADARGUMENT, "Expiry date %s is not yyyy-MM-dd", expiry);
    if (!keypair(EVP_PKEY_X25519, ephemeral, public) || !agree(ephemeral, to->x, public, to->x, key))
        return fail(CRYPTOFAILED, "Cannot agree a key with %s", uid);
    begin(&b, ENCRYPTED, d->cipher, 0, &d->c[0]);
    put(&b, to->x, 32); put(&b, public, 32);
    rc = seal(d, dest, source, ENCRYPTED, d->cipher, key, expiry, &b);
    free(b.p);
    return rc;
}
static int signfile(int h, const char *dest, const char *source, const char *passphrase) {
    db *d;
    unsigned char salt[16], k[64];
    buf b = { 0 };
    int rc = ready(h, &d);
    if (rc) return rc;
    begin(&b, SIGNED, *passphrase ? d->cipher : 0, *passphrase != 0, &d->c[0]);
    if (*passphrase) { RAND_bytes(salt, 16); stretch(passphrase, salt, k); put(&b, salt, 16); put(&b, k + 32, 32); }
    rc = seal(d, dest, source, SIGNED, d->cipher, *passphrase ? k : NULL, "", &b);
    free(b.p);
    return rc;
}
static int keyfile(int h, const char *path, const char *uid, int common) {
    db *d;
    buf b = { 0 };
    int rc = ready(h, &d);
    if (rc) return rc;
    party *s = common ? contact(d, uid) : d->c;
    if (!s) return fail(NOCONTACT, "No contact %s", uid);
    begin(&b, common ? OURKEY : MYKEY, 0, 0, &d->c[0]);
    if (common) putparty(&b, s);
    rc = emit(d, path, common ? OURKEY : MYKEY, common && d->binary, NULL, &b);
    free(b.p);
    return rc;
}

/* ---- entry points ---- */

static int opendb(const char *path, int *h) {
    int i = 0;
    *h = 0;
    while (i < MAXHANDLES && dbs[i]) i++;
    if (i == MAXHANDLES) return fail(BADHANDLE, "Too many open handles");
    db *d = dbs[i] = calloc(1, sizeof *d);
    makepath(d->root, sizeof d->root, path, NULL);
    d->id = ++lastid;
    d->cipher = 2;
    int rc = load(d);
    if (rc) { free(d->c); free(d); dbs[i] = NULL; return rc; }
    *h = d->id;
    return 0;
}
static int closedb(int h) {
    for (int i = 0; i < MAXHANDLES; i++)
        if (dbs[i] && dbs[i]->id == h) { free(dbs[i]->c); OPENSSL_cleanse(dbs[i], sizeof *dbs[i]); free(dbs[i]); dbs[i] = NULL; }
    return 0;
}
static int message(unsigned char *out, int size, int n) {
    static const struct { int n; const char *text; } texts[] = {
        { NOTREGISTERED, "No user is registered in this database" }, { REGISTERED, "A user is already registered in this database" },
        { NOTLOGGEDIN, "Not logged in: the password has not been checked" }, { NOCONTACT, "Contact not found" },
        { BADHANDLE, "The database is not open" }, { REFUSED, "Paid licences cannot be registered: only a free licence is available" },
        { BADFILE, "Not a valid PTP file or record, or it has been altered" }, { BADARGUMENT, "Invalid argument" },
        { CRYPTOFAILED, "Cryptographic operation failed" }, { BADPASSWORD, "Unrecognized Password" },
        { CANTREAD, "Cannot open the source file" }, { CANTWRITE, "Write access denied to target directory or file" },
        { OTHERPERSON, "A contact with this user id already exists for another person" },
        { KEYMISMATCH, "Contact verification error" }, { NOTFORYOU, "Cannot decrypt the file" },
        { NEEDPASSPHRASE, "Pass phrase required for signed file" }, { EXPIRED, "Encrypted file has expired" } };
    char t[64];
    snprintf(t, sizeof t, "Error %d", n);
    give(out, size, n == 99 ? detail : t);
    for (size_t i = 0; i < sizeof texts / sizeof *texts; i++) if (texts[i].n == n) give(out, size, texts[i].text);
    return 0;
}
static int about(unsigned char *out, int size) {
    give(out, size, "PTPLib stand-in: X25519 and Ed25519 keys, PBKDF2-SHA256 password protection, ChaCha20 (CypherMax), "
                    "AES-256-CBC (AES) and 3DES-EDE-CBC (TDEA) ciphers, from OpenSSL libcrypto. Free Edition.");
    return 0;
}
static int checkpassword(int h, const char *password) {
    db *d = find(h);
    unsigned char k[64], keys[96];
    if (!d) return fail(BADHANDLE, "Handle %d is not open", h);
    if (!d->n) return fail(NOTREGISTERED, "No user is registered in %s", d->root);
    d->authed = 0;
    stretch(password, d->salt, k);
    if (CRYPTO_memcmp(k + 32, d->check, 32) || runcipher(2, 0, k, d->iv, d->wrapped, 80, keys) != 64)
        return fail(BADPASSWORD, "Wrong password for %s", d->c[0].uid);
    memcpy(d->keys, keys, 64);
    d->authed = 1;
    return 0;
}
static int changepassword(int h, const char *password) {
    db *d;
    int rc = ready(h, &d);
    return rc ? rc : protect(d, password);
}
static int registerfree(int h, const char *uid, const char *password) {
    db *d = find(h);
    char path[4096];
    party o = { 0 };
    if (!d) return fail(BADHANDLE, "Handle %d is not open", h);
    if (d->n) return fail(REGISTERED, "%s is already registered in %s", d->c[0].uid, d->root);
    if (!*uid || strlen(uid) >= UIDSIZE) return fail(BADARGUMENT, "A user id has 1 to %d characters", UIDSIZE - 1);
    strcpy(o.uid, uid);
    today(o.setup, sizeof o.setup, "%d/%m/%y");
    if (!keypair(EVP_PKEY_X25519, d->keys, o.x) || !keypair(EVP_PKEY_ED25519, d->keys + 32, o.ed))
        return fail(CRYPTOFAILED, "Cannot make keys");
    dbpath(d, path, "interlock.ptp/");
    for (char *s = path + 1; *s; s++) if (*s == '/') { *s = 0; mkdir(path, 0700); *s = '/'; }
    add(d, &o);
    int rc = protect(d, password);
    if (!rc) rc = savecontacts(d);
    if (rc) { d->n = 0; return rc; }
    alias(d);
    d->authed = 1;
    return 0;
}
static int getcontact(int h, int i, unsigned char *uid, int uidsize, unsigned char *code, int codesize,
                      unsigned char *setup, int setupsize, int *idtype) {
    db *d = find(h);
    char t[32];
    if (!d) return fail(BADHANDLE, "Handle %d is not open", h);
    if (i < 0 || i >= d->n) return fail(NOCONTACT, "No contact %d", i);
    identitycode(&d->c[i], t, sizeof t);
    give(uid, uidsize, d->c[i].uid); give(code, codesize, t); give(setup, setupsize, d->c[i].setup);
    *idtype = d->c[i].type;
    return 0;
}
static int exportcontact(int h, int i, unsigned char *uid, int uidsize, unsigned char *out, int size) {
    db *d = find(h);
    buf b = { 0 };
    if (!d) return fail(BADHANDLE, "Handle %d is not open", h);
    if (i < 0 || i >= d->n) return fail(NOCONTACT, "No contact %d", i);
    record(&d->c[i], &b);
    put(&b, "", 1);
    int fits = b.n <= (size_t)size;
    if (fits) { give(uid, uidsize, d->c[i].uid); give(out, size, (char *)b.p); }
    free(b.p);
    return fits ? 0 : fail(BADARGUMENT, "The record of %s needs %d bytes", d->c[i].uid, (int)b.n);
}
static int importcontact(int h, const char *uid, const char *rec, int *isnew) {
    db *d;
    party p;
    int rc = ready(h, &d);
    if (rc) return rc;
    if (!unrecord((const unsigned char *)rec, strlen(rec), &p)) return fail(BADFILE, "The record of %s is damaged", uid);
    if (strcasecmp(p.uid, uid)) return fail(BADARGUMENT, "The record belongs to %s, not %s", p.uid, uid);
    party *c = contact(d, uid);
    if (c && !samekeys(c, &p)) return fail(OTHERPERSON, "%s in the contact list has other keys", c->uid);
    *isnew = 0;
    if (c == d->c) return 0;
    *isnew = !c;
    if (c) c->type = p.type; else add(d, &p);
    return savecontacts(d);
}
static int deletecontact(int h, const char *uid) {
    db *d;
    int rc = ready(h, &d);
    if (rc) return rc;
    party *c = contact(d, uid);
    if (!c) return fail(NOCONTACT, "No contact %s", uid);
    if (c == d->c) return fail(BADARGUMENT, "The owner %s cannot be deleted", uid);
    memmove(c, c + 1, (d->c + d->n - c - 1) * sizeof *c);
    d->n--;
    return savecontacts(d);
}
static int option(int h, int cipher, int value) {
    db *d = find(h);
    if (!d) return fail(BADHANDLE, "Handle %d is not open", h);
    if (cipher) d->cipher = value; else d->binary = value;
    return 0;
}
static int count(int h, int *n) {
    db *d = find(h);
    if (!d) return fail(BADHANDLE, "Handle %d is not open", h);
    *n = d->n;
    return 0;
}
static int status(int h, int *value, int registered, int unregistered) {
    db *d = find(h);
    if (!d) return fail(BADHANDLE, "Handle %d is not open", h);
    *value = d->n ? registered : unregistered;
    return 0;
}
static int freeops(int *full, int *max, int *remaining) {
    *full = *max = *remaining = 0;
    return 0;
}

#define API(name, parameters, call) \
    int name parameters { pthread_mutex_lock(&lock); int rc = call; pthread_mutex_unlock(&lock); return rc; }
API(PTPOpen, (const char *path, int *h), opendb(S(path), h))
API(PTPClose, (int h), closedb(h))
API(PTPGetErrorMessage, (int h, unsigned char *out, int size, int n), ((void)h, message(out, size, n)))
API(PTPAbout, (int h, unsigned char *out, int size), ((void)h, about(out, size)))
API(PTPCheckPassword, (int h, const char *password), checkpassword(h, S(password)))
API(PTPChangePassword, (int h, const char *password), changepassword(h, S(password)))
API(PTPGetNofContacts, (int h, int *n), count(h, n))
API(PTPRegistrationStatus, (int h, int *value), status(h, value, 2, 0))
API(PTPProductOptionCode, (int h, int *value), status(h, value, -1, -1))
API(PTPFreeOpsRemaining, (int h, int *full, int *max, int *remaining), ((void)h, freeops(full, max, remaining)))
API(PTPFreeOpsOverride, (int h, int code), ((void)h, (void)code, 0))
API(PTPCancelUpgrade, (int h), ((void)h, 0))
API(PTPRegisterFreeLicense, (int h, const char *uid, const char *password), registerfree(h, S(uid), S(password)))
API(PTPRegisterFullLicense, (int h, const char *c, const char *u, const char *s, const char *p), fail(REFUSED, "No full licence"))
API(PTPRegisterAdminLicense, (int h, const char *c, const char *u, const char *s, const char *p), fail(REFUSED, "No admin licence"))
API(PTPUpgradeLicense, (int h, const char *c, const char *u, const char *s, const char *p), fail(REFUSED, "No licence upgrade"))
API(PTPUpgradeRegistration, (int h, const char *c, const char *s), fail(REFUSED, "No registration upgrade"))
API(PTPGetContact, (int h, int i, unsigned char *uid, int uidsize, unsigned char *code, int codesize, unsigned char *setup,
                    int setupsize, int *idtype), getcontact(h, i, uid, uidsize, code, codesize, setup, setupsize, idtype))
API(PTPDeleteContact, (int h, const char *uid), deletecontact(h, S(uid)))
API(PTPExportContact, (int h, int i, unsigned char *uid, int uidsize, unsigned char *out, int size),
    exportcontact(h, i, uid, uidsize, out, size))
API(PTPImportContact, (int h, const char *uid, const char *rec, int overwrite, int *isnew), importcontact(h, S(uid), S(rec), isnew))
API(PTPCreatePublicKey, (int h, const char *path), keyfile(h, S(path), "", 0))
API(PTPCreateOurPublicKey, (int h, const char *path, const char *uid), keyfile(h, S(path), S(uid), 1))
API(PTPSign, (int h, const char *dest, const char *source, const char *passphrase), signfile(h, S(dest), S(source), S(passphrase)))
API(PTPDecrypt2, (int h, const char *dest, const char *source, unsigned char *uid, int uidsize, int *change, int *filetype,
                  int *idtype, unsigned char *commonid), decryptfile(h, S(dest), S(source), uid, uidsize, change, "", filetype, idtype))
API(PTPDecryptSigned, (int h, const char *dest, const char *source, unsigned char *uid, int uidsize, int *change,
                       const char *passphrase, int *filetype), decryptfile(h, S(dest), S(source), uid, uidsize, change, S(passphrase), filetype, NULL))
API(PTPEncryptToBinary, (int h, int binary), option(h, 0, binary != 0))
API(PTPEncrypt, (int h, const char *dest, const char *source, const char *uid), encryptfile(h, S(dest), S(source), S(uid), ""))
API(PTPEncrypt2, (int h, const char *dest, const char *source, const char *uid, const char *expiry),
    encryptfile(h, S(dest), S(source), S(uid), S(expiry)))
API(PTPCp512SymmetricEncryption, (int h), option(h, 1, 1))
API(PTPAesSymmetricEncryption, (int h), option(h, 1, 2))
API(PTPTdeaSymmetricEncryption, (int h), option(h, 1, 3))
