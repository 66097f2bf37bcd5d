/*
 * Stand-in for SAIA's PCD driver ScommDll52.dll, and for Sload52.dll's onboard info (SAIA_PG5
 * declares it with the entry _PcdGetOnboardInfo@8, which NGMScan.exe.config maps to
 * PcdGetOnboardInfo here), with the PCD controller it talks to: a PCD in RUN whose M-Bus driver
 * data blocks send each telegram on their M-Bus line and return the answer.
 * A DB is an M-Bus driver DB when the variable PCD_MBUS_<db> names its channel and line, e.g.
 * PCD_MBUS_4000=1:COM1 (a serial port, M-Bus 2400 baud 8E1); other DBs are plain words.
 * DB words: 0 "MBUS", 1 buffer version, 2 driver version, 3 channel << 16 | channel type,
 * 4 baud rate, 13 timeout (ms), 14 handshake, 15 telegram length or answer frame type << 16 |
 * size, 16.. telegram or answer bytes (four a word, the first on top) or error code, argument.
 * Handshake, client: 0 end, 1 request, 2 send, 3 send and answer, 8 keep-alive, 9 re-init;
 * driver: 100 free, 101 ready, 103 busy, 110 error, 112 no answer, 114 answer not completed
 * (raw bytes), 115 answer (between header and checksum; E5 as frame type E5).
 * Channel setups are INI sections read and written through the kernel32 stand-in.
 */
#include <errno.h>
#include <fcntl.h>
#include <poll.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <termios.h>
#include <time.h>
#include <unistd.h>

int GetPrivateProfileStringA(const char *, const char *, const char *, char *, int, const char *);
int WritePrivateProfileStringA(const char *, const char *, const char *, const char *);

/* SAIA_PG5.tagPCDOPENDATA as marshalled (ReqStation flattened, same offsets). */
typedef struct {
    short Port, Device; int bPguMode;
    unsigned SbusMode, Protocol, BaudRate, TsDelay, TnDelay, Timeout, BreakLen, UartFifoLen;
    int bDontClose, bPortOpen, bConnected; unsigned dwType;
    char Channel[64], Section[64]; unsigned ModeToTry, Cpu; int bAutoStn; unsigned Retry;
    char DeviceName[64]; int bUseModem, bAutoAnswer; char PhoneNumber[64];
    unsigned CountryCode, AreaCode; char Location[64]; int bUseDialing; unsigned DialRetry;
    int bBues; void *hPWDlgParentWnd;
    unsigned short SbusStation, FdlStation, TcpPort; unsigned IpAddress;
    short SrcSap, DstSap, BDstSap; unsigned char Reserved[70];
} PCDOPENDATA;

enum { PCD_OK = 0, PCD_BADPARM = 10, PCD_CANTOPEN = 17, PCD_NOTOPEN = 35 };
enum { NDB = 8, NW = 128, CONN = 1, RUN = 2 };

static struct { int db, fd, chan, send; char line[256]; volatile int w[NW]; } dbs[NDB];
static int ndb, open_, connected;
static unsigned short station;

/* The DB's words; an M-Bus driver DB gets its header and handshake 100 on first use. */
static int find_db(int db)
{
    char name[32];
    const char *v;
    int i;
    for (i = 0; i < ndb; i++) if (dbs[i].db == db) return i;
    if (ndb == NDB) return -1;
    memset(&dbs[ndb], 0, sizeof dbs[0]);
    dbs[ndb].db = db;
    dbs[ndb].fd = -1;
    snprintf(name, sizeof name, "PCD_MBUS_%d", db);
    if ((v = getenv(name)) && sscanf(v, "%d:%255s", &dbs[ndb].chan, dbs[ndb].line) == 2) {
        dbs[ndb].w[0] = 0x4D425553;
        dbs[ndb].w[1] = 2;
        dbs[ndb].w[2] = 2007218;
        dbs[ndb].w[3] = dbs[ndb].chan << 16 | 232;
        dbs[ndb].w[4] = 2400;
        dbs[ndb].w[13] = 1500;
        dbs[ndb].w[14] = 100;
    }
    return ndb++;
}

static long now_ms(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1000L + t.tv_nsec / 1000000;
}

/* Reads one M-Bus answer (E5, short or long frame) until complete or ms have passed. */
static int read_frame(int fd, unsigned char *b, int ms)
{
    struct pollfd p = { fd, POLLIN, 0 };
    long end = now_ms() + ms;
    int n = 0, need = 1;
    while (n < need && end - now_ms() > 0 && poll(&p, 1, end - now_ms()) > 0 && read(fd, b + n, 1) == 1) {
        n++;
        if (n == 1) need = b[0] == 0x10 ? 5 : b[0] == 0x68 ? 4 : 1;
        else if (n == 4 && b[0] == 0x68) need = b[1] + 6;
    }
    return n;
}

static void put_bytes(int i, const unsigned char *b, int n)
{
    int k;
    for (k = 0; k < n; k++) {
        if (k % 4 == 0) dbs[i].w[16 + k / 4] = 0;
        dbs[i].w[16 + k / 4] |= (unsigned)b[k] << (24 - 8 * (k % 4));
    }
}

static void finish(int i, int code)
{
    __sync_synchronize();
    __sync_bool_compare_and_swap(&dbs[i].w[14], 103, code);
}

/* The M-Bus driver's session: the telegram in words 15.. goes out on the DB's line; with
 * handshake 3 the answer (or none) comes back in the DB. */
static void *session(void *arg)
{
    int i = (int)(long)arg, n = dbs[i].w[15], k, cs = 0;
    unsigned char t[300], b[300];
    struct termios tio;
    if (n < 0 || n > 260) n = 0;
    for (k = 0; k < n; k++) t[k] = dbs[i].w[16 + k / 4] >> (24 - 8 * (k % 4));
    if (dbs[i].fd < 0 && (dbs[i].fd = open(dbs[i].line, O_RDWR | O_NOCTTY)) >= 0) {
        tcgetattr(dbs[i].fd, &tio);
        cfmakeraw(&tio);
        tio.c_cflag |= PARENB | CLOCAL | CREAD;
        cfsetspeed(&tio, B2400);
        tcsetattr(dbs[i].fd, TCSANOW, &tio);
    }
    if (dbs[i].fd < 0 || tcflush(dbs[i].fd, TCIFLUSH) || write(dbs[i].fd, t, n) != n) {
        dbs[i].w[16] = 8;
        dbs[i].w[17] = errno;
        finish(i, 110);
        return NULL;
    }
    if (dbs[i].send == 2) {
        finish(i, 101);
        return NULL;
    }
    if ((n = read_frame(dbs[i].fd, b, dbs[i].w[13] > 0 ? dbs[i].w[13] : 1500)) == 0) {
        finish(i, 112);
        return NULL;
    }
    if (b[0] == 0x68 && n >= 6 && n == b[1] + 6 && b[2] == b[1] && b[3] == 0x68 && b[n - 1] == 0x16) {
        for (k = 4; k < n - 2; k++) cs += b[k];
        if ((cs & 0xFF) == b[n - 2]) {
            put_bytes(i, b + 4, n - 6);
            dbs[i].w[15] = 0x68 << 16 | (n - 6);
            finish(i, 115);
            return NULL;
        }
    } else if (b[0] == 0xE5 || (b[0] == 0x10 && n == 5 && b[3] == ((b[1] + b[2]) & 0xFF) && b[4] == 0x16)) {
        put_bytes(i, b + 1, b[0] == 0x10 ? 2 : 0);
        dbs[i].w[15] = b[0] << 16 | (b[0] == 0x10 ? 2 : 0);
        finish(i, 115);
        return NULL;
    }
    put_bytes(i, b, n);
    dbs[i].w[15] = b[0] << 16 | n;
    finish(i, 114);
    return NULL;
}

/* What the M-Bus driver does with a handshake the client wrote. */
static void handshake(int i)
{
    pthread_t th;
    int h = dbs[i].w[14];
    if (!dbs[i].line[0]) return;
    if (h == 0) dbs[i].w[14] = 100;
    else if (h == 1 || h == 8 || h == 9) dbs[i].w[14] = 101;
    else if (h == 2 || h == 3) {
        dbs[i].send = h;
        dbs[i].w[14] = 103;
        if (pthread_create(&th, NULL, session, (void *)(long)i) == 0) pthread_detach(th);
        else finish(i, 199);
    }
}

static int setup_read(const char *file, const char *section, PCDOPENDATA *o)
{
    char v[64];
    if (!file || !section || !o || access(file, R_OK) != 0) return PCD_CANTOPEN;
    GetPrivateProfileStringA(section, "Channel", "", o->Channel, sizeof o->Channel, file);
    GetPrivateProfileStringA(section, "Port", "1", v, sizeof v, file);
    o->Port = atoi(v);
    GetPrivateProfileStringA(section, "BaudRate", "9600", v, sizeof v, file);
    o->BaudRate = atoi(v);
    GetPrivateProfileStringA(section, "Timeout", "1000", v, sizeof v, file);
    o->Timeout = atoi(v);
    GetPrivateProfileStringA(section, "Station", "0", v, sizeof v, file);
    o->SbusStation = atoi(v);
    return PCD_OK;
}

int PcdRdChanSetupFromIni(const char *file, const char *section, PCDOPENDATA *o)
{
    return setup_read(file, section, o);
}

/* The channel's name (second argument) is the section's Channel key; it is not looked up. */
int PcdRdChanSetupFromIniEx(const char *file, const char *channel, const char *section, PCDOPENDATA *o)
{
    return setup_read(file, section, o);
}

int PcdWrChanSetupToIni(const char *file, const char *section, PCDOPENDATA *o)
{
    char v[64];
    int ok;
    if (!file || !section || !o) return PCD_BADPARM;
    ok = WritePrivateProfileStringA(section, "Channel", o->Channel, file);
    snprintf(v, sizeof v, "%d", o->Port);
    ok &= WritePrivateProfileStringA(section, "Port", v, file);
    snprintf(v, sizeof v, "%u", o->BaudRate);
    ok &= WritePrivateProfileStringA(section, "BaudRate", v, file);
    snprintf(v, sizeof v, "%u", o->Timeout);
    ok &= WritePrivateProfileStringA(section, "Timeout", v, file);
    snprintf(v, sizeof v, "%u", o->SbusStation);
    ok &= WritePrivateProfileStringA(section, "Station", v, file);
    return ok ? PCD_OK : PCD_CANTOPEN;
}

int PcdConnectChannel(int *conn, PCDOPENDATA *o, int flags, int wnd)
{
    open_ = connected = o->bPortOpen = o->bConnected = 1;
    station = o->SbusStation;
    *conn = CONN;
    return PCD_OK;
}

int PcdDisconnectChannel(int conn, int flags, int wnd)
{
    if (conn != CONN || !open_) return PCD_NOTOPEN;
    connected = 0;
    return PCD_OK;
}

/* Closing the PC's port ends the session with the PCD: its DBs and lines start afresh. */
int PcdComClose(int conn, int flags, int wnd)
{
    if (conn != CONN || !open_) return PCD_NOTOPEN;
    for (; ndb > 0; ndb--) if (dbs[ndb - 1].fd >= 0) close(dbs[ndb - 1].fd);
    open_ = connected = 0;
    return PCD_OK;
}

int PcdRdStation(int conn, int *stn)
{
    if (conn != CONN || !connected) return PCD_NOTOPEN;
    *stn = station;
    return PCD_OK;
}

int PcdRdStatus(int conn, int cpu, int *status)
{
    if (conn != CONN || !connected) return PCD_NOTOPEN;
    *status = RUN;
    return PCD_OK;
}

int PcdRdDBItem(int conn, int db, int offset, int *count, int *value)
{
    int i, k;
    if (conn != CONN || !connected) return PCD_NOTOPEN;
    if ((i = find_db(db)) < 0 || offset < 0 || *count < 0 || offset + *count > NW) return PCD_BADPARM;
    for (k = 0; k < *count; k++) value[k] = dbs[i].w[offset + k];
    return PCD_OK;
}

int PcdWrDBItem(int conn, int db, int offset, int count, int *value)
{
    int i, k;
    if (conn != CONN || !connected) return PCD_NOTOPEN;
    if ((i = find_db(db)) < 0 || offset < 0 || count < 0 || offset + count > NW) return PCD_BADPARM;
    for (k = 0; k < count; k++) dbs[i].w[offset + k] = value[k];
    if (offset <= 14 && offset + count > 14) handshake(i);
    return PCD_OK;
}

/* SAIA_PG5.PCD_ONBOARDINFO: serial number, MAC address, firmware, system name, date, spare. */
int PcdGetOnboardInfo(int conn, unsigned char *info)
{
    if (conn != CONN || !connected) return PCD_NOTOPEN;
    memset(info, 0, 224);
    memcpy(info, "\0\0\0\0\x01\x23\x45\x67", 8);
    memcpy(info + 8, "\0\x50\xC2\0\0\x01\0\0", 8);
    strcpy((char *)info + 16, "1.28.16");
    strcpy((char *)info + 48, "PCD stand-in");
    strcpy((char *)info + 80, "2024-01-01");
    return PCD_OK;
}
