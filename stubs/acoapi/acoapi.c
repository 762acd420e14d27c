/*
 * acoapi.c - a stand-in for the vendor's native acoapi.dll (a CANopen stack bound to CAN interface
 * hardware), written from this project's callers: 001_CANopenNetWorkUtility/src/acoapi.cs and the
 * code that calls it. It is not the vendor's library and exports only the functions the project calls.
 *
 * The CAN bus is simulated: every open port binds the first free UDP port of a range of 16 on
 * 127.0.0.1 (first port from ACOAPI_BUS_PORT, default 47000) and sends each frame to the others, so
 * every node of every process on this machine shares one bus, whatever the port name and bit rate.
 * On it runs a small CANopen node: object dictionary read from an EDS file, NMT states and boot-up,
 * node guarding, heartbeat, EMCY, SDO server and client, PDOs, and a master's network of remote nodes.
 * One thread per process receives frames and runs the timers; each batch of callbacks runs after it on a
 * short-lived thread that it joins, with no lock held (Mono waits at exit for a thread that entered managed code).
 * acoFreeNode returns once the callbacks queued before it have run, so none reaches a caller that has let go.
 *
 * Build: gcc -shared -fPIC -O2 -o libacoapi.so acoapi.c -lpthread
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <errno.h>
#include <netinet/in.h>
#include <poll.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/socket.h>
#include <time.h>
#include <unistd.h>

typedef uint8_t u8;
typedef uint16_t u16;
typedef uint32_t u32;
typedef uint64_t u64;

/* Codes from acoapi.cs */
#define ACOOD_READ_NOT_ALLOWED 0x06010001u
#define ACOOD_WRITE_NOT_ALLOWED 0x06010002u
#define ACOOD_NO_SUCH_OBJECT 0x06020000u
#define ACOOD_LENGTH_DATA_TOO_HIGH 0x06070012u
#define ACOOD_LENGTH_DATA_TOO_LOW 0x06070013u
#define ACOOD_NO_SUCH_SUBINDEX 0x06090011u
#define ACOSDOABT_TOGGLE_NOT_ALTERNED 0x05030000u
#define ACOSDOABT_TIMED_OUT 0x05040000u
#define ACOSDOABT_UNKNOW_COMMAND 0x05040001u
#define ACOSDOABT_GENERAL_ERROR 0x08000000u
#define ACOERRBASE 0x25100000u
#define ACOERR_INVALID_EDS_CONTENT (ACOERRBASE + 1)
#define ACOERR_SDO_READ_FAILED (ACOERRBASE + 2)
#define ACOERR_STATE_CHANGED_FAILED (ACOERRBASE + 4)
#define ACOERR_INVALID_MASTER (ACOERRBASE + 5)
#define ACOERR_INVALID_NODEID (ACOERRBASE + 6)
#define ACOERR_INVALID_NODE (ACOERRBASE + 7)
#define ACOERR_CANPORT_NOT_OPEN (ACOERRBASE + 10)
#define ACOERR_NOT_SUPPORT (ACOERRBASE + 11)
#define ACOERR_EMCY_FAILED (ACOERRBASE + 14)

enum { NS_INIT = 0x00, NS_STOPPED = 0x04, NS_OPER = 0x05, NS_PREOP = 0x7F, NS_UNKNOWN = 0x0F };
enum { R_SLAVE = 0, R_MASTER = 1, R_REMOTE = 2, R_UNKNOWN = 15 };
enum { ET_INIT, ET_PREOP, ET_OPER, ET_STOPPED, ET_SYNC, ET_PDO, ET_COUNT };
enum { K_NODE, K_REMOTE, K_NET };
enum { A_RW, A_RO, A_WO, A_CONST };
enum { C_GEN, C_DATA, C_BOOT, C_HBERR, C_EMCY, C_READ, C_WRITE, C_PDO };

typedef struct {
  u16 idx;
  u8 sub, type, acc;
  u32 len;
  u8 *d;
  char *def;
  void *cb, *cbArg; /* data-changed callback */
} Ent;

typedef struct {
  pthread_cond_t cv;
  int done;
  u32 abort, len;
  u8 *buf;
} Waiter;

typedef struct Job { /* one SDO client transfer */
  struct Job *next;
  u32 h, len, pos;
  u16 idx;
  u8 id, sub, type, up, seg, tog;
  u8 *buf;
  long long deadline;
  void *cb, *arg;
  Waiter *w;
} Job;

typedef struct Obj {
  u32 h;
  int kind, role, state;
  u8 id;
  Ent *od; /* node */
  int nod, fd, port, base, tog;
  long long hbNext;
  void *gcb[ET_COUNT], *garg[ET_COUNT], *emcyCb, *emcyArg, *hbeCb, *hbeArg, *pdoCb, *pdoArg;
  struct { int on, up, tog; u16 idx; u8 sub; u8 *buf; u32 len, pos; } ss; /* SDO server */
  Job *jobs;                                                                  /* SDO client queue */
  struct Obj *net;    /* master node and remote node: their network */
  struct Obj *master; /* network */
  void *bootCb, *bootArg;
  int guard, lost; /* remote node: guard request unanswered, loss reported */
} Obj;

typedef struct Call {
  struct Call *next;
  int k;
  void *fn, *arg;
  u32 h, a, b, c, d, e;
  u8 *p;
} Call;

static pthread_mutex_t L = PTHREAD_MUTEX_INITIALIZER;
static pthread_once_t once = PTHREAD_ONCE_INIT;
static __thread int onBus; /* the dispatcher and its callback threads */
static Obj **objs;
static int nobj;
static u32 nextH = 1;
static Call *cq, **cqt = &cq;
static unsigned long posted, ran; /* calls queued so far, and run so far */
static pthread_cond_t ranCv = PTHREAD_COND_INITIALIZER;

static long long now(void) {
  struct timespec t;
  clock_gettime(CLOCK_MONOTONIC, &t);
  return t.tv_sec * 1000LL + t.tv_nsec / 1000000;
}

static Obj *find(u32 h, int kind) {
  for (int i = 0; h && i < nobj; i++)
    if (objs[i]->h == h && (kind < 0 || objs[i]->kind == kind)) return objs[i];
  return NULL;
}

static Obj *newObj(int kind) {
  Obj *o = calloc(1, sizeof *o), **a = realloc(objs, (nobj + 1) * sizeof *objs);
  if (!o || !a) { free(o); if (a) objs = a; return NULL; }
  objs = a;
  o->h = nextH++;
  o->kind = kind;
  o->fd = -1;
  objs[nobj++] = o;
  return o;
}

static void dropObj(Obj *o) {
  for (int i = 0; i < nobj; i++)
    if (objs[i] == o) { objs[i] = objs[--nobj]; break; }
  free(o);
}

/* Queues a callback; the dispatcher has it called later with no lock held. */
static void post(int k, void *fn, void *arg, u32 h, u32 a, u32 b, u32 c, u32 d, u32 e, const void *p, u32 plen) {
  if (!fn) return;
  Call *x = calloc(1, sizeof *x);
  if (!x) return;
  *x = (Call){NULL, k, fn, arg, h, a, b, c, d, e, calloc(plen > 8 ? plen + 1 : 9, 1)};
  if (p && x->p) memcpy(x->p, p, plen);
  *cqt = x;
  cqt = &x->next;
  posted++;
}

static void runCalls(Call *c) {
  while (c) {
    Call *n = c->next;
    switch (c->k) { /* also for a handle being freed: acoFreeNode waits for them */
      case C_GEN: ((void (*)(u32, void *))c->fn)(c->h, c->arg); break;
      case C_DATA: ((u32(*)(u32, u16, u8, u8, u32, void *, void *))c->fn)(c->h, c->a, c->b, c->c, c->d, c->p, c->arg); break;
      case C_BOOT:
      case C_HBERR: ((void (*)(u32, u8, void *))c->fn)(c->h, c->a, c->arg); break;
      case C_EMCY: ((void (*)(u32, u8, u16, u8, void *, void *))c->fn)(c->h, c->a, c->b, c->c, c->p, c->arg); break;
      case C_READ:
        ((void (*)(u32, u8, u16, u8, u8, u32, void *, u32, void *))c->fn)(c->h, c->a >> 24, c->a & 0xFFFF, c->b, c->c, c->d,
                                                                        c->p, c->e, c->arg);
        break;
      case C_WRITE: ((void (*)(u32, u8, u16, u8, u32, void *))c->fn)(c->h, c->a >> 24, c->a & 0xFFFF, c->b, c->e, c->arg); break;
      case C_PDO: ((void (*)(u32, int, u32, u8, u8, void *, void *))c->fn)(c->h, (int)c->a, c->b, c->c, c->d, c->p, c->arg); break;
    }
    free(c->p);
    free(c);
    c = n;
  }
}

/* ---- the bus ---- */

static void sendFrame(Obj *n, u32 cob, int rtr, int len, const u8 *d) {
  u8 pkt[14] = {'C', 'F', cob & 0xFF, (cob >> 8) & 0x7, rtr ? 1 : 0, len};
  if (n->fd < 0) return;
  if (d && len) memcpy(pkt + 6, d, len);
  for (int j = 0; j < 16; j++) {
    struct sockaddr_in a = {.sin_family = AF_INET, .sin_port = htons(n->base + j), .sin_addr.s_addr = htonl(INADDR_LOOPBACK)};
    if (n->base + j != n->port) sendto(n->fd, pkt, sizeof pkt, 0, (struct sockaddr *)&a, sizeof a);
  }
}

static void closePort(Obj *n) {
  if (n->fd >= 0) close(n->fd);
  n->fd = -1;
}

/* ---- object dictionary ---- */

static const u8 tsize[0x1C] = {4, 1, 1, 2, 4, 1, 2, 4, 4, 0, 0, 0, 6, 6, 4, 0, 3, 8, 5, 6, 7, 8, 3, 4, 5, 6, 7, 8};
static int isVar(u8 t) { return t == 0x09 || t == 0x0A || t == 0x0B || t == 0x0F; }

static Ent *get(Obj *n, u16 idx, u8 sub) {
  for (int i = 0; i < n->nod; i++)
    if (n->od[i].idx == idx && n->od[i].sub == sub) return &n->od[i];
  return NULL;
}

static u32 missing(Obj *n, u16 idx) {
  for (int i = 0; i < n->nod; i++)
    if (n->od[i].idx == idx) return ACOOD_NO_SUCH_SUBINDEX;
  return ACOOD_NO_SUCH_OBJECT;
}

static u32 val32(Ent *e) {
  u32 v = 0;
  if (e) memcpy(&v, e->d, e->len < 4 ? e->len : 4);
  return v;
}

/* Stores a new value: strings and domains take any length, the other types their own size. */
static u32 store(Ent *e, const u8 *p, u32 len) {
  if (isVar(e->type)) {
    u8 *d = realloc(e->d, len > 8 ? len + 1 : 9);
    if (!d) return ACOSDOABT_GENERAL_ERROR;
    memset(d, 0, len > 8 ? len + 1 : 9);
    e->d = d;
    e->len = len;
  } else if (len > e->len) return ACOOD_LENGTH_DATA_TOO_HIGH;
  else if (len < e->len) return ACOOD_LENGTH_DATA_TOO_LOW;
  if (len && p) memcpy(e->d, p, len);
  return 0;
}

static void freeOd(Ent *od, int n) {
  for (int i = 0; i < n; i++) free(od[i].d), free(od[i].def);
  free(od);
}

static void setDefault(Ent *e, int id) {
  const char *v = e->def ? e->def : "", *q = strcasestr(v, "$NODEID"), *p = v;
  u64 x, add = 0;
  if (isVar(e->type)) {
    e->len = strlen(v);
    e->d = calloc(e->len + 9, 1);
    if (e->d) memcpy(e->d, v, e->len);
    return;
  }
  e->len = tsize[e->type < 0x1C ? e->type : 0];
  e->d = calloc(9, 1);
  if (q) {
    add = id;
    if (q == v) p = q + 7;
    while (*p == '+' || isspace((u8)*p)) p++;
  }
  if ((e->type == 0x08 || e->type == 0x11) && strncasecmp(p, "0x", 2)) {
    double f = strtod(p, NULL);
    float g = (float)f;
    if (e->d) memcpy(e->d, e->type == 0x08 ? (void *)&g : (void *)&f, e->len);
    return;
  }
  x = strtoull(p, NULL, 0) + add;
  if (e->d) memcpy(e->d, &x, 8);
}

static FILE *openPath(const char *path) {
  FILE *f = fopen(path, "r");
  if (!f && strchr(path, '\\')) { /* a Windows-style path from the callers */
    char *q = strdup(path);
    for (char *c = q; c && *c; c++)
      if (*c == '\\') *c = '/';
    if (q) f = fopen(q, "r");
    free(q);
  }
  return f;
}

static char *trim(char *s) {
  while (isspace((u8)*s)) s++;
  char *e = s + strlen(s);
  while (e > s && isspace((u8)e[-1])) *--e = 0;
  return s;
}

/* Reads the object sections of an EDS file: [1000], [1400sub1], with DataType, AccessType, DefaultValue.
   Returns the number of entries, or -1 when there is no file or no object in it. */
static int readEds(const char *path, Ent **pod, int *dcfId) {
  FILE *f = path ? openPath(path) : NULL;
  char line[1024];
  Ent cur = {0}, *od = NULL;
  int n = 0, in = 0, have = 0, otype = 0, hasSub = 0;
  if (!f) return -1;
  *dcfId = 0;
  for (int eof = 0; !eof;) {
    if (!fgets(line, sizeof line, f)) eof = 1, strcpy(line, "[]");
    char *s = trim(line);
    if (*s == '[') { /* a new section: keep the entry of the one before */
      if (in == 1 && have && (hasSub || (otype != 8 && otype != 9))) {
        int dup = 0;
        for (int i = 0; i < n; i++) dup |= od[i].idx == cur.idx && od[i].sub == cur.sub;
        Ent *a = dup ? NULL : realloc(od, (n + 1) * sizeof *od);
        if (a) od = a, od[n++] = cur, cur.def = NULL;
      }
      free(cur.def);
      memset(&cur, 0, sizeof cur);
      in = have = otype = hasSub = 0;
      char *e = strchr(s, ']'), *end = NULL;
      if (!e) continue;
      *e = 0;
      s++;
      if (!strcasecmp(s, "DeviceComissioning")) in = 2;
      else if (strlen(s) >= 4 && isxdigit((u8)s[0]) && isxdigit((u8)s[1]) && isxdigit((u8)s[2]) && isxdigit((u8)s[3])) {
        char hx[5] = {s[0], s[1], s[2], s[3], 0};
        cur.idx = (u16)strtoul(hx, NULL, 16);
        if (!s[4]) in = 1;
        else if (!strncasecmp(s + 4, "sub", 3) && isxdigit((u8)s[7])) {
          unsigned long sub = strtoul(s + 7, &end, 16);
          if (!*end && sub < 256) cur.sub = (u8)sub, in = 1, hasSub = 1;
        }
      }
      continue;
    }
    char *eq = strchr(s, '=');
    if (!eq || *s == ';') continue;
    *eq = 0;
    char *key = trim(s), *val = trim(eq + 1);
    if (in == 2 && !strcasecmp(key, "NodeID")) *dcfId = (int)strtol(val, NULL, 0);
    if (in != 1) continue;
    if (!strcasecmp(key, "DataType")) cur.type = (u8)strtoul(val, NULL, 0), have = 1;
    else if (!strcasecmp(key, "ObjectType")) otype = (int)strtol(val, NULL, 0);
    else if (!strcasecmp(key, "DefaultValue")) free(cur.def), cur.def = strdup(val);
    else if (!strcasecmp(key, "AccessType"))
      cur.acc = !strcasecmp(val, "ro") ? A_RO : !strcasecmp(val, "const") ? A_CONST : !strcasecmp(val, "wo") ? A_WO : A_RW;
  }
  fclose(f);
  if (!n) return free(od), -1;
  *pod = od;
  return n;
}

/* ---- CANopen node ---- */

static void setState(Obj *n, int s) {
  int et = s == NS_OPER ? ET_OPER : s == NS_STOPPED ? ET_STOPPED : s == NS_PREOP ? ET_PREOP : ET_INIT;
  n->state = s;
  post(C_GEN, n->gcb[et], n->garg[et], n->h, 0, 0, 0, 0, 0, NULL, 0);
}

static void boot(Obj *n) {
  u8 z = 0;
  setState(n, NS_INIT);
  n->tog = 0;
  n->ss.on = 0;
  sendFrame(n, 0x700 + n->id, 0, 1, &z);
  setState(n, NS_PREOP);
}

/* Sends the TPDOs (transmission type 254/255) that map entry chg. */
static void tpdo(Obj *n, Ent *chg) {
  if (n->state != NS_OPER) return;
  for (int i = 0; i < n->nod; i++) {
    Ent *c = &n->od[i], *tt, *m0;
    if (c->idx < 0x1800 || c->idx > 0x19FF || c->sub != 1 || (val32(c) & 0x80000000u)) continue;
    u16 k = c->idx - 0x1800;
    tt = get(n, 0x1800 + k, 2);
    m0 = get(n, 0x1A00 + k, 0);
    if ((tt && val32(tt) < 254) || !m0) continue;
    u8 buf[8] = {0};
    u32 off = 0, hit = 0, cnt = val32(m0) & 0xFF;
    for (u32 j = 1; j <= cnt; j++) {
      u32 v = val32(get(n, 0x1A00 + k, j)), nb = (v & 0xFF) / 8;
      Ent *t = get(n, v >> 16, (v >> 8) & 0xFF);
      if (off + nb > 8) break;
      if (t) memcpy(buf + off, t->d, nb < t->len ? nb : t->len);
      hit |= t == chg;
      off += nb;
    }
    if (hit) sendFrame(n, val32(c) & 0x7FF, 0, off, buf);
  }
}

/* Unpacks a frame received on an RPDO's COB-ID into the dictionary. */
static void rpdo(Obj *n, u32 cob, int len, const u8 *d) {
  for (int i = 0; i < n->nod; i++) {
    Ent *c = &n->od[i], *m0;
    if (c->idx < 0x1400 || c->idx > 0x15FF || c->sub != 1 || (val32(c) & 0x80000000u) || (val32(c) & 0x7FF) != cob) continue;
    u16 k = c->idx - 0x1400;
    u32 off = 0, cnt = (m0 = get(n, 0x1600 + k, 0)) ? val32(m0) & 0xFF : 0;
    for (u32 j = 1; j <= cnt; j++) {
      u32 v = val32(get(n, 0x1600 + k, j)), nb = (v & 0xFF) / 8;
      Ent *t = get(n, v >> 16, (v >> 8) & 0xFF);
      if (t && !isVar(t->type) && nb == t->len && off + nb <= (u32)len && memcmp(t->d, d + off, nb)) {
        memcpy(t->d, d + off, nb);
        post(C_DATA, t->cb, t->cbArg, n->h, t->idx, t->sub, t->type, t->len, 0, t->d, t->len);
      }
      off += nb;
    }
    post(C_PDO, n->pdoCb, n->pdoArg, n->h, k, cob, 0, len, 0, d, len);
    post(C_GEN, n->gcb[ET_PDO], n->garg[ET_PDO], n->h, 0, 0, 0, 0, 0, NULL, 0);
  }
}

static void sdoAbort(Obj *n, u32 cob, u16 idx, u8 sub, u32 code) {
  u8 f[8] = {0x80, idx & 0xFF, idx >> 8, sub, code & 0xFF, (code >> 8) & 0xFF, (code >> 16) & 0xFF, code >> 24};
  sendFrame(n, cob, 0, 8, f);
}

/* A download from the network: store, tell the application, send the TPDOs that map it. */
static u32 netWrite(Obj *n, Ent *e, const u8 *p, u32 len) {
  u32 ab = store(e, p, len);
  if (ab) return ab;
  post(C_DATA, e->cb, e->cbArg, n->h, e->idx, e->sub, e->type, e->len, 0, e->d, e->len);
  tpdo(n, e);
  return 0;
}

static void sdoServer(Obj *n, const u8 *d) {
  u32 rc = 0x580 + n->id, ab = 0, k;
  u8 f[8] = {0, d[1], d[2], d[3]}, cs = d[0] >> 5, t = (d[0] >> 4) & 1;
  u16 idx = d[1] | d[2] << 8;
  Ent *e = NULL;
  if (cs == 4) { n->ss.on = 0; return; }
  if (cs == 1 || cs == 2) { /* initiate download / upload */
    n->ss.on = 0;
    e = get(n, idx, d[3]);
    ab = !e ? missing(n, idx) : cs == 1 && (e->acc == A_RO || e->acc == A_CONST) ? ACOOD_WRITE_NOT_ALLOWED
                            : cs == 2 && e->acc == A_WO ? ACOOD_READ_NOT_ALLOWED : 0;
    if (!ab && cs == 1 && (d[0] & 2)) {
      k = (d[0] & 1) ? 4u - ((d[0] >> 2) & 3) : isVar(e->type) || e->len > 4 ? 4 : e->len;
      ab = netWrite(n, e, d + 4, k);
    }
    if (ab) { sdoAbort(n, rc, idx, d[3], ab); return; }
    free(n->ss.buf);
    memset(&n->ss, 0, sizeof n->ss);
    n->ss.idx = idx, n->ss.sub = d[3];
    if (cs == 1) {
      f[0] = 0x60;
      if (!(d[0] & 2)) n->ss.on = 1;
    } else if (e->len >= 1 && e->len <= 4) {
      f[0] = 0x43 | (4 - e->len) << 2;
      memcpy(f + 4, e->d, e->len);
    } else {
      f[0] = 0x41;
      memcpy(f + 4, &e->len, 4);
      n->ss.buf = malloc(e->len + 1);
      if (n->ss.buf) memcpy(n->ss.buf, e->d, e->len), n->ss.len = e->len, n->ss.on = n->ss.up = 1;
    }
    sendFrame(n, rc, 0, 8, f);
    return;
  }
  if (!n->ss.on || (cs != 0 && cs != 3) || (cs == 3) != n->ss.up || t != n->ss.tog) {
    sdoAbort(n, rc, n->ss.idx, n->ss.sub, n->ss.on && t != n->ss.tog ? ACOSDOABT_TOGGLE_NOT_ALTERNED : ACOSDOABT_UNKNOW_COMMAND);
    n->ss.on = 0;
    return;
  }
  n->ss.tog ^= 1;
  memset(f, 0, 8);
  if (cs == 3) { /* upload segment */
    k = n->ss.len - n->ss.pos > 7 ? 7 : n->ss.len - n->ss.pos;
    f[0] = t << 4 | (7 - k) << 1 | (n->ss.pos + k == n->ss.len);
    memcpy(f + 1, n->ss.buf + n->ss.pos, k);
    n->ss.pos += k;
    n->ss.on = n->ss.pos < n->ss.len;
  } else { /* download segment */
    k = 7 - ((d[0] >> 1) & 7);
    u8 *b = realloc(n->ss.buf, n->ss.len + k + 1);
    if (!b) { sdoAbort(n, rc, n->ss.idx, n->ss.sub, ACOSDOABT_GENERAL_ERROR); n->ss.on = 0; return; }
    memcpy(b + n->ss.len, d + 1, k);
    n->ss.buf = b, n->ss.len += k;
    f[0] = 0x20 | t << 4;
    if (d[0] & 1) {
      n->ss.on = 0;
      e = get(n, n->ss.idx, n->ss.sub);
      ab = e ? netWrite(n, e, n->ss.buf, n->ss.len) : missing(n, n->ss.idx);
      if (ab) { sdoAbort(n, rc, n->ss.idx, n->ss.sub, ab); return; }
    }
  }
  sendFrame(n, rc, 0, 8, f);
}

/* ---- SDO client ---- */

static void jobStart(Obj *n) {
  Job *j = n->jobs;
  u8 f[8] = {0x40, j->idx & 0xFF, j->idx >> 8, j->sub};
  if (!j->up && j->len >= 1 && j->len <= 4) f[0] = 0x23 | (4 - j->len) << 2, memcpy(f + 4, j->buf, j->len);
  else if (!j->up) f[0] = 0x21, memcpy(f + 4, &j->len, 4);
  j->deadline = now() + 1000;
  sendFrame(n, 0x600 + j->id, 0, 8, f);
}

static void jobDone(Obj *n, u32 abort) {
  Job *j = n->jobs;
  n->jobs = j->next;
  if (j->up) j->len = j->pos;
  if (abort && (j->seg || abort == ACOSDOABT_TIMED_OUT)) sdoAbort(n, 0x600 + j->id, j->idx, j->sub, abort);
  if (j->w) {
    j->w->abort = abort, j->w->len = j->len, j->w->buf = j->buf, j->w->done = 1;
    j->buf = NULL;
    pthread_cond_broadcast(&j->w->cv);
  } else if (j->up)
    post(C_READ, j->cb, j->arg, j->h, (u32)j->id << 24 | j->idx, j->sub, j->type, abort ? 0 : j->len, abort, j->buf, abort ? 0 : j->len);
  else post(C_WRITE, j->cb, j->arg, j->h, (u32)j->id << 24 | j->idx, j->sub, 0, 0, abort, NULL, 0);
  free(j->buf);
  free(j);
  if (n->jobs) jobStart(n);
}

static void sendSeg(Obj *n, Job *j) {
  u32 k = j->len - j->pos > 7 ? 7 : j->len - j->pos;
  u8 f[8] = {j->tog << 4 | (7 - k) << 1 | (j->pos + k >= j->len)};
  memcpy(f + 1, j->buf + j->pos, k);
  j->pos += k;
  j->deadline = now() + 1000;
  sendFrame(n, 0x600 + j->id, 0, 8, f);
}

static int append(Job *j, const u8 *p, u32 k) {
  u8 *b = realloc(j->buf, j->pos + k + 9);
  if (!b) return 0;
  memcpy(b + j->pos, p, k);
  memset(b + j->pos + k, 0, 9);
  j->buf = b, j->pos += k;
  return 1;
}

static void sdoClient(Obj *n, const u8 *d) {
  Job *j = n->jobs;
  u8 cs = d[0] >> 5, t = (d[0] >> 4) & 1, f[8] = {0};
  if (cs == 4) { j->seg = 0; jobDone(n, d[4] | d[5] << 8 | d[6] << 16 | (u32)d[7] << 24); return; }
  if (j->seg && t != j->tog && cs <= 1) { jobDone(n, ACOSDOABT_TOGGLE_NOT_ALTERNED); return; }
  if (j->up && cs == 2 && !j->seg) { /* initiate upload answer */
    if (d[0] & 2) { jobDone(n, append(j, d + 4, (d[0] & 1) ? 4 - ((d[0] >> 2) & 3) : 4) ? 0 : ACOSDOABT_GENERAL_ERROR); return; }
    j->seg = 1;
  } else if (j->up && cs == 0 && j->seg) { /* upload segment */
    if (!append(j, d + 1, 7 - ((d[0] >> 1) & 7))) { jobDone(n, ACOSDOABT_GENERAL_ERROR); return; }
    if (d[0] & 1) { j->seg = 0; jobDone(n, 0); return; }
    j->tog ^= 1;
  } else if (!j->up && cs == 3 && !j->seg) { /* initiate download answer */
    if (j->len >= 1 && j->len <= 4) { jobDone(n, 0); return; }
    j->seg = 1;
    sendSeg(n, j);
    return;
  } else if (!j->up && cs == 1 && j->seg) { /* download segment answer */
    if (j->pos >= j->len) { j->seg = 0; jobDone(n, 0); return; }
    j->tog ^= 1;
    sendSeg(n, j);
    return;
  } else { j->seg = 1; jobDone(n, ACOSDOABT_UNKNOW_COMMAND); return; }
  f[0] = 0x60 | j->tog << 4;
  j->deadline = now() + 1000;
  sendFrame(n, 0x600 + j->id, 0, 8, f);
}

static Obj *clientOf(u32 h) {
  Obj *o = find(h, K_NODE), *r = o ? NULL : find(h, K_REMOTE);
  return o ? o : r && r->net ? r->net->master : NULL;
}

static Job *enqueue(Obj *n, u32 h, u8 id, int up, u16 idx, u8 sub, u8 type, u32 len, const void *p) {
  Job *j = calloc(1, sizeof *j), **t = &n->jobs;
  if (!j) return NULL;
  *j = (Job){.h = h, .len = len, .idx = idx, .id = id, .sub = sub, .type = type, .up = up, .buf = malloc(len + 9)};
  if (!j->buf) return free(j), NULL;
  memset(j->buf, 0, len + 9);
  if (!up && len && p) memcpy(j->buf, p, len);
  while (*t) t = &(*t)->next;
  *t = j;
  if (n->jobs == j) jobStart(n);
  return j;
}

/* acoGetODentry / acoSetODentry on a remote node: the same SDO transfer, waited for. Lock held. */
static u32 sdoWait(Obj *r, int up, u16 idx, u8 sub, u8 type, u32 *len, u8 *p) {
  Obj *m = r->net ? r->net->master : NULL;
  Waiter w = {.done = 0};
  if (!m) return ACOERR_INVALID_MASTER;
  if (m->fd < 0) return ACOERR_CANPORT_NOT_OPEN;
  if (onBus) return ACOERR_SDO_READ_FAILED; /* would wait on itself */
  pthread_cond_init(&w.cv, NULL);
  Job *j = enqueue(m, r->h, r->id, up, idx, sub, type, up ? 0 : *len, p);
  if (j) j->w = &w;
  while (j && !w.done) pthread_cond_wait(&w.cv, &L);
  pthread_cond_destroy(&w.cv);
  if (!j) return ACOSDOABT_GENERAL_ERROR;
  if (up && !w.abort) {
    u32 k = *len && *len < w.len ? *len : w.len;
    if (p) memcpy(p, w.buf, k);
    *len = k;
  }
  free(w.buf);
  return w.abort;
}

/* ---- the master's view of its remote nodes ---- */

static Obj *remote(Obj *net, u8 id) {
  for (int i = 0; net && i < nobj; i++)
    if (objs[i]->kind == K_REMOTE && objs[i]->net == net && objs[i]->id == id) return objs[i];
  return NULL;
}

static void onNodeControl(Obj *net, u8 id, const u8 *d, int len) {
  Obj *r = remote(net, id);
  if (len == 1 && d[0] == 0) post(C_BOOT, net->bootCb, net->bootArg, net->h, id, 0, 0, 0, 0, NULL, 0);
  if (r) r->state = len == 1 && d[0] == 0 ? NS_PREOP : d[0] & 0x7F, r->guard = r->lost = 0;
}

static void onFrame(Obj *n, u32 cob, int rtr, int len, const u8 *d) {
  int on = n->state != NS_INIT;
  if (cob == 0 && !rtr && len >= 2 && on && (d[1] == 0 || d[1] == n->id)) {
    if (d[0] == 1) setState(n, NS_OPER);
    else if (d[0] == 2) setState(n, NS_STOPPED);
    else if (d[0] == 0x80) setState(n, NS_PREOP);
    else if (d[0] == 0x81 || d[0] == 0x82) boot(n);
    return;
  }
  if (on && rtr && cob == 0x700u + n->id) {
    u8 b = n->state | (n->tog ? 0x80 : 0);
    n->tog ^= 1;
    sendFrame(n, cob, 0, 1, &b);
    return;
  }
  if (rtr) return;
  if (on && n->state != NS_STOPPED && len == 8 && cob == 0x600u + n->id) sdoServer(n, d);
  else if (n->jobs && len == 8 && cob == 0x580u + n->jobs->id) sdoClient(n, d);
  else if (cob > 0x80 && cob < 0x100 && len >= 3)
    post(C_EMCY, n->emcyCb, n->emcyArg, n->h, cob - 0x80, d[0] | d[1] << 8, d[2], 0, 0, d + 3, 5);
  else if (cob > 0x700 && cob < 0x780 && len >= 1 && n->net) onNodeControl(n->net, cob - 0x700, d, len);
  else if (n->state == NS_OPER) rpdo(n, cob, len, d);
}

static void tick(void) {
  long long t = now();
  for (int i = 0; i < nobj; i++) {
    Obj *n = objs[i];
    if (n->kind != K_NODE) continue;
    u32 ms = val32(get(n, 0x1017, 0)) & 0xFFFF;
    if (ms && n->fd >= 0 && n->state != NS_INIT && t >= n->hbNext) {
      u8 b = n->state;
      sendFrame(n, 0x700 + n->id, 0, 1, &b);
      n->hbNext = t + ms;
    }
    if (n->jobs && t > n->jobs->deadline) jobDone(n, ACOSDOABT_TIMED_OUT);
  }
}

static void *runBatch(void *c) {
  onBus = 1;
  runCalls(c);
  return NULL;
}

static void *dispatch(void *unused) {
  (void)unused;
  onBus = 1;
  for (;;) {
    struct pollfd pf[64];
    int np = 0;
    u8 pkt[64];
    pthread_mutex_lock(&L);
    for (int i = 0; i < nobj && np < 64; i++)
      if (objs[i]->kind == K_NODE && objs[i]->fd >= 0) pf[np++] = (struct pollfd){objs[i]->fd, POLLIN, 0};
    pthread_mutex_unlock(&L);
    poll(pf, np, 10);
    pthread_mutex_lock(&L);
    for (int k = 0; k < np; k++) {
      if (!(pf[k].revents & POLLIN)) continue;
      for (int i = 0; i < nobj; i++) { /* the fd may have been closed meanwhile: read only a port still open */
        Obj *n = objs[i];
        if (n->kind != K_NODE || n->fd != pf[k].fd) continue;
        ssize_t r;
        while ((r = recv(n->fd, pkt, sizeof pkt, MSG_DONTWAIT)) >= 0)
          if (r == 14 && pkt[0] == 'C' && pkt[1] == 'F' && pkt[5] <= 8) onFrame(n, pkt[2] | (pkt[3] & 7) << 8, pkt[4], pkt[5], pkt + 6);
        break;
      }
    }
    tick();
    Call *c = cq;
    unsigned long upto = posted;
    cq = NULL, cqt = &cq;
    pthread_mutex_unlock(&L);
    pthread_t t;
    if (c && pthread_create(&t, NULL, runBatch, c) == 0) pthread_join(t, NULL);
    else runCalls(c);
    pthread_mutex_lock(&L);
    ran = upto;
    pthread_cond_broadcast(&ranCv);
    pthread_mutex_unlock(&L);
  }
  return NULL;
}

static void startDispatcher(void) {
  pthread_attr_t a;
  pthread_t disp;
  pthread_attr_init(&a);
  pthread_attr_setdetachstate(&a, PTHREAD_CREATE_DETACHED);
  pthread_create(&disp, &a, dispatch, NULL);
  pthread_attr_destroy(&a);
}

#define LOCK pthread_mutex_lock(&L)
#define RET(v) do { u32 rv_ = (v); pthread_mutex_unlock(&L); return rv_; } while (0)

/* ---- exported: nodes ---- */

u32 acoCreateNode(const char *driver) {
  (void)driver;
  pthread_once(&once, startDispatcher);
  LOCK;
  Obj *o = newObj(K_NODE);
  if (o) o->role = R_SLAVE, o->state = NS_INIT;
  RET(o ? o->h : 0);
}

static void freeNet(Obj *net) {
  for (int i = nobj - 1; i >= 0; i--)
    if (objs[i]->kind == K_REMOTE && objs[i]->net == net) dropObj(objs[i]), i = nobj;
  if (net->master) net->master->net = NULL, net->master->role = R_SLAVE;
  dropObj(net);
}

void acoFreeNode(u32 h) {
  LOCK;
  Obj *n = find(h, K_NODE);
  if (n) {
    closePort(n);
    if (n->net) n->net->master = NULL;
    while (n->jobs) jobDone(n, ACOSDOABT_GENERAL_ERROR);
    freeOd(n->od, n->nod);
    free(n->ss.buf);
    dropObj(n);
  }
  /* the calls queued until now run before it returns: none comes after the caller lets go */
  for (unsigned long upto = posted; !onBus && ran < upto;) pthread_cond_wait(&ranCv, &L);
  pthread_mutex_unlock(&L);
}

u32 acoOpenCANPort(u32 h, const char *name, int kbits) {
  (void)name, (void)kbits;
  LOCK;
  Obj *n = find(h, K_NODE);
  if (!n) RET(ACOERR_INVALID_NODE);
  if (n->fd >= 0) RET(0);
  const char *env = getenv("ACOAPI_BUS_PORT");
  int base = env ? atoi(env) : 0;
  n->base = base > 0 && base < 65520 ? base : 47000;
  n->fd = socket(AF_INET, SOCK_DGRAM | SOCK_CLOEXEC, 0);
  for (int j = 0; n->fd >= 0 && j < 16; j++) {
    struct sockaddr_in a = {.sin_family = AF_INET, .sin_port = htons(n->base + j), .sin_addr.s_addr = htonl(INADDR_LOOPBACK)};
    if (!bind(n->fd, (struct sockaddr *)&a, sizeof a)) { n->port = n->base + j; RET(0); }
  }
  closePort(n);
  RET(ACOERR_CANPORT_NOT_OPEN);
}

u32 acoCloseCANPort(u32 h) {
  LOCK;
  Obj *n = find(h, K_NODE);
  if (n) closePort(n);
  RET(n ? 0 : ACOERR_INVALID_NODE);
}

u32 acoNodeImportEDS(u32 h, const char *file, u8 *pNodeId) {
  Ent *od = NULL;
  int dcf, id = pNodeId ? *pNodeId : 0, cnt = readEds(file, &od, &dcf);
  if (cnt < 0) return ACOERR_INVALID_EDS_CONTENT;
  if (id < 1 || id > 127) id = dcf; /* no node id given: the one the file is commissioned with */
  if (id < 1 || id > 127) return freeOd(od, cnt), ACOERR_INVALID_NODEID;
  for (int i = 0; i < cnt; i++) setDefault(&od[i], id);
  LOCK;
  Obj *n = find(h, K_NODE);
  if (!n) { freeOd(od, cnt); RET(ACOERR_INVALID_NODE); }
  freeOd(n->od, n->nod);
  n->od = od, n->nod = cnt, n->id = (u8)id;
  if (pNodeId) *pNodeId = (u8)id;
  RET(0);
}

u8 acoGetNodeId(u32 h) {
  LOCK;
  Obj *n = find(h, K_NODE), *r = find(h, K_REMOTE);
  RET(n ? n->id : r ? r->id : 255);
}

int acoGetNodeState(u32 h) {
  LOCK;
  Obj *n = find(h, K_NODE), *r = find(h, K_REMOTE);
  RET(n ? n->state : r ? r->state : NS_UNKNOWN);
}

int acoGetNodeRole(u32 h) {
  LOCK;
  Obj *n = find(h, K_NODE);
  RET(n ? n->role : find(h, K_REMOTE) ? R_REMOTE : R_UNKNOWN);
}

u32 acoStartNode(u32 h) {
  LOCK;
  Obj *n = find(h, K_NODE);
  if (!n) RET(ACOERR_INVALID_NODE);
  if (n->fd < 0) RET(ACOERR_CANPORT_NOT_OPEN);
  if (n->id < 1 || n->id > 127) RET(ACOERR_INVALID_NODEID);
  boot(n);
  RET(0);
}

u32 acoStopNode(u32 h) {
  LOCK;
  Obj *n = find(h, K_NODE);
  if (n && n->state != NS_STOPPED) setState(n, NS_STOPPED); /* after acoStopNetwork: no second Stop event */
  RET(n ? 0 : ACOERR_INVALID_NODE);
}

/* ---- exported: dictionary ---- */

u32 acoGetODentry(u32 h, u16 idx, u8 sub, u8 *pType, u32 *pLen, void *p) {
  u32 zero = 0;
  LOCK;
  Obj *n = find(h, K_NODE), *r = n ? NULL : find(h, K_REMOTE);
  if (!pLen) pLen = &zero;
  if (r) RET(sdoWait(r, 1, idx, sub, pType ? *pType : 0, pLen, p));
  if (!n) RET(ACOERR_INVALID_NODE);
  Ent *e = get(n, idx, sub);
  if (!e) RET(missing(n, idx));
  u32 k = *pLen && *pLen < e->len ? *pLen : e->len;
  if (p) memcpy(p, e->d, k);
  if (pType) *pType = e->type;
  *pLen = k;
  RET(0);
}

u32 acoSetODentry(u32 h, u16 idx, u8 sub, u8 type, u32 len, const void *p) {
  LOCK;
  Obj *n = find(h, K_NODE), *r = n ? NULL : find(h, K_REMOTE);
  if (r) RET(sdoWait(r, 0, idx, sub, type, &len, (u8 *)p));
  if (!n) RET(ACOERR_INVALID_NODE);
  Ent *e = get(n, idx, sub);
  if (!e) RET(missing(n, idx));
  if (e->acc == A_RO || e->acc == A_CONST) RET(ACOOD_WRITE_NOT_ALLOWED);
  u32 ab = store(e, p, len);
  if (!ab) tpdo(n, e);
  RET(ab);
}

u32 acoRegODDataChangedEvent(u32 h, u16 idx, u8 sub, void *cb, void *arg) {
  LOCK;
  Obj *n = find(h, K_NODE);
  Ent *e = n ? get(n, idx, sub) : NULL;
  if (e) e->cb = cb, e->cbArg = arg;
  RET(!n ? ACOERR_INVALID_NODE : e ? 0 : missing(n, idx));
}

/* ---- exported: events ---- */

u32 acoRegGeneralEvent(u32 h, int et, void *cb, void *arg) {
  LOCK;
  Obj *n = find(h, K_NODE);
  if (!n) RET(ACOERR_INVALID_NODE);
  if (et < 0 || et >= ET_COUNT) RET(ACOERR_NOT_SUPPORT);
  n->gcb[et] = cb, n->garg[et] = arg;
  RET(0);
}

#define REG(fn, cbf, argf)                 \
  u32 fn(u32 h, void *cb, void *arg) {     \
    LOCK;                                  \
    Obj *n = find(h, K_NODE);              \
    if (n) n->cbf = cb, n->argf = arg;     \
    RET(n ? 0 : ACOERR_INVALID_NODE);      \
  }
REG(acoRegEmcyEvent, emcyCb, emcyArg)
REG(acoRegHeartbeatErrorEvent, hbeCb, hbeArg)
REG(acoRegRecvPDOEvent, pdoCb, pdoArg)

u32 acoSendEmcy(u32 h, u16 code, u8 mask, u16 addInfo, const u8 *manuf) {
  (void)addInfo;
  LOCK;
  Obj *n = find(h, K_NODE);
  if (!n) RET(ACOERR_INVALID_NODE);
  if (n->fd < 0 || (n->state != NS_PREOP && n->state != NS_OPER)) RET(ACOERR_EMCY_FAILED);
  Ent *e = get(n, 0x1001, 0);
  u8 f[8] = {code & 0xFF, code >> 8, e ? (e->d[0] |= mask) : mask};
  if (manuf) memcpy(f + 3, manuf, 5);
  sendFrame(n, 0x80 + n->id, 0, 8, f);
  RET(0);
}

u32 acoSendData(u32 h, u32 cob, int rtr, u32 len, const u8 *p) {
  LOCK;
  Obj *n = clientOf(h);
  if (!n) RET(ACOERR_INVALID_NODE);
  if (n->fd < 0) RET(ACOERR_CANPORT_NOT_OPEN);
  if (len > 8 || cob > 0x7FF) RET(ACOERR_NOT_SUPPORT);
  sendFrame(n, cob, rtr, len, p);
  RET(0);
}

/* ---- exported: SDO client ---- */

static u32 sdoRequest(u32 h, u8 id, int up, u16 idx, u8 sub, u8 type, u32 len, const void *p, void *cb, void *arg) {
  LOCK;
  Obj *n = clientOf(h);
  if (!n) RET(ACOERR_INVALID_NODE);
  if (n->fd < 0) RET(ACOERR_CANPORT_NOT_OPEN);
  if (id < 1 || id > 127) RET(ACOERR_INVALID_NODEID);
  Job *j = enqueue(n, h, id, up, idx, sub, type, len, p);
  if (j) j->cb = cb, j->arg = arg;
  RET(j ? 0 : ACOSDOABT_GENERAL_ERROR);
}

u32 acoReadSDO(u32 h, u8 id, u16 idx, u8 sub, u8 type, void *cb, void *arg) {
  return sdoRequest(h, id, 1, idx, sub, type, 0, NULL, cb, arg);
}

u32 acoWriteSDO(u32 h, u8 id, u16 idx, u8 sub, u8 type, u32 len, const void *p, void *cb, void *arg) {
  return sdoRequest(h, id, 0, idx, sub, type, len, p, cb, arg);
}

/* ---- exported: network ---- */

u32 acoCreateNetwork(u32 hMaster) {
  LOCK;
  Obj *m = find(hMaster, K_NODE), *net = m && !m->net ? newObj(K_NET) : NULL;
  if (net) net->master = m, m->net = net, m->role = R_MASTER;
  RET(net ? net->h : 0);
}

void acoFreeNetwork(u32 h) {
  LOCK;
  Obj *net = find(h, K_NET);
  if (net) freeNet(net);
  pthread_mutex_unlock(&L);
}

static void nmtSend(Obj *m, u8 cs, u8 id) {
  u8 f[2] = {cs, id};
  sendFrame(m, 0, 0, 2, f);
}

/* Network handle to its master with an open port, or an error code in *err. */
static Obj *masterOf(u32 h, u32 *err, Obj **pnet) {
  Obj *net = find(h, K_NET);
  *pnet = net;
  *err = !net ? ACOERR_INVALID_NODE : !net->master ? ACOERR_INVALID_MASTER : net->master->fd < 0 ? ACOERR_CANPORT_NOT_OPEN : 0;
  return *err ? NULL : net->master;
}

static u32 netState(u32 h, int start) {
  u32 err;
  Obj *net, *m;
  LOCK;
  if (!(m = masterOf(h, &err, &net))) RET(err);
  setState(m, start ? NS_OPER : NS_STOPPED);
  for (int i = 0; i < nobj; i++)
    if (objs[i]->kind == K_REMOTE && objs[i]->net == net) nmtSend(m, start ? 1 : 2, objs[i]->id);
  RET(0);
}

u32 acoStartNetwork(u32 h) { return netState(h, 1); }
u32 acoStopNetwork(u32 h) { return netState(h, 0); }

u32 acoGetRemoteNode(u32 h, u32 id) {
  LOCK;
  Obj *r = id < 256 ? remote(find(h, K_NET), (u8)id) : NULL;
  RET(r ? r->h : 0);
}

u32 acoNetworkAddSlave(u32 h, u32 id, const char *file) {
  (void)file; /* the remote node's dictionary is reached by SDO; its EDS is not needed */
  LOCK;
  Obj *net = find(h, K_NET), *r = NULL;
  if (net && id >= 1 && id <= 127 && !remote(net, (u8)id) && (r = newObj(K_REMOTE)))
    r->role = R_REMOTE, r->id = (u8)id, r->state = NS_UNKNOWN, r->net = net;
  RET(r ? r->h : 0);
}

static u32 nmtCmd(u32 h, u8 id, int cs) {
  u32 err;
  Obj *net, *m;
  LOCK;
  if (!(m = masterOf(h, &err, &net))) RET(err);
  if (id > 127) RET(ACOERR_INVALID_NODEID);
  if (cs < 0) RET(ACOERR_STATE_CHANGED_FAILED);
  nmtSend(m, (u8)cs, id);
  RET(0);
}

u32 acoStartRemoteNode(u32 h, u8 id) { return nmtCmd(h, id, 1); }
u32 acoStopRemoteNode(u32 h, u8 id) { return nmtCmd(h, id, 2); }
u32 acoNetworkSetState(u32 h, u8 id, int st) {
  return nmtCmd(h, id, st == NS_OPER ? 1 : st == NS_STOPPED ? 2 : st == NS_PREOP ? 0x80 : -1);
}

u32 acoReqNodeGuard(u32 h, u8 id) {
  u32 err;
  Obj *net, *m, *r;
  LOCK;
  if (!(m = masterOf(h, &err, &net))) RET(err);
  if (!(r = remote(net, id))) RET(ACOERR_INVALID_NODEID);
  if (r->guard) { /* the last request got no answer */
    r->state = NS_UNKNOWN;
    if (!r->lost) post(C_HBERR, m->hbeCb, m->hbeArg, m->h, id, 0, 0, 0, 0, NULL, 0);
    r->lost = 1;
  }
  r->guard = 1;
  sendFrame(m, 0x700 + id, 1, 0, NULL);
  RET(0);
}

u32 acoRegBootupEvent(u32 h, void *cb, void *arg) {
  LOCK;
  Obj *net = find(h, K_NET);
  if (net) net->bootCb = cb, net->bootArg = arg;
  RET(net ? 0 : ACOERR_INVALID_NODE);
}
