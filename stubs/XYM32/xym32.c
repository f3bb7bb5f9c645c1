/* Stand-in for the Windows XMODEM/YMODEM library XYM32.DLL (declared in 001's xym32.vb), mapped in by
   the dllmap in RoborunPlus.exe.config. Only what frmUpdateFirmware calls: xyAcquire, xyStartTx (one
   file, XMODEM: Batch is not used), xyDriver, xyGetParameter, xyAbort and xyRelease. It sends a real
   XMODEM transfer through libwsc32.so (stubs/WSC32): the receiver's 'C' chooses CRC-16 blocks, NAK
   the 8-bit checksum; each block is sent again on NAK or timeout, up to 10 times; EOT ends it. */
#include <errno.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

int SioGetc(int port);
int SioPutc(int port, int ch);

#define SOH 1
#define STX 2
#define EOT 4
#define ACK 6
#define NAK 0x15
#define CAN 0x18
#define EOF_CHAR 0x1A
#define WSC_NO_DATA -100

#define XY_IDLE 0
#define XY_UNKNOWN_ERROR -300
#define XY_ALREADY_ACTIVE_ERROR -301
#define XY_CANNOT_OPEN_ERROR -302
#define XY_EMPTY_FILE_ERROR -303
#define XY_NO_STARTUP_CHAR_ERROR -304
#define XY_NO_EOT_ACK_ERROR -307
#define XY_CANCELLED_ERROR -309
#define XY_RETRIES_ERROR -311
#define XY_TIMED_OUT_ERROR -313
#define XY_NO_SUCH_FILE_ERROR -314
#define XY_PORT_RANGE_ERROR -316
#define XY_ABORTED_ERROR -318
#define XY_MEMORY_ERROR -319
#define XY_GET_ERROR_CODE 0
#define XY_GET_PACKET 2
#define XY_GET_STATE 3
#define XY_GET_FILE_SIZE 4

enum { WAIT_START = 1, WAIT_ACK, WAIT_EOT_ACK };   /* states xyDriver returns while a transfer runs */
#define STARTUP_WAIT 10000   /* ms for the receiver's first 'C' or NAK */
#define ANSWER_WAIT 10000    /* ms for the answer to a block or to EOT */
#define RETRIES 10

typedef struct {
    int state, error, oneK, crc, packet, retries;
    unsigned char *data;
    long size;
    long long deadline;
} Transfer;

static Transfer *ports;
static int first, count;

static long long now_ms(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1000LL + t.tv_nsec / 1000000;
}

static Transfer *get(int port)
{
    return ports && port >= first && port < first + count ? &ports[port - first] : NULL;
}

int xyAcquire(int firstPort, int lastPort)
{
    if (ports || lastPort < firstPort) return XY_PORT_RANGE_ERROR;
    first = firstPort;
    count = lastPort - firstPort + 1;
    ports = calloc(count, sizeof(Transfer));
    return ports ? 0 : XY_MEMORY_ERROR;
}

int xyRelease(void)
{
    for (int i = 0; ports && i < count; i++) free(ports[i].data);
    free(ports);
    ports = NULL;
    return 0;
}

static void finish(Transfer *x, int error)
{
    x->state = XY_IDLE;
    x->error = error;
    free(x->data);
    x->data = NULL;
}

static void cancel(int port, Transfer *x, int error)
{
    for (int i = 0; i < 3; i++) SioPutc(port, CAN);
    finish(x, error);
}

static void send_block(int port, Transfer *x)
{
    int size = x->oneK && x->crc ? 1024 : 128;
    long start = (long)(x->packet - 1) * size;
    unsigned int check = 0;
    SioPutc(port, size == 1024 ? STX : SOH);
    SioPutc(port, x->packet & 0xFF);
    SioPutc(port, 255 - (x->packet & 0xFF));
    for (int i = 0; i < size; i++) {
        unsigned char b = start + i < x->size ? x->data[start + i] : EOF_CHAR;
        SioPutc(port, b);
        if (!x->crc) { check += b; continue; }
        check ^= (unsigned int)b << 8;
        for (int bit = 0; bit < 8; bit++)
            check = check & 0x8000 ? (check << 1) ^ 0x1021 : check << 1;
    }
    if (x->crc) SioPutc(port, (check >> 8) & 0xFF);
    SioPutc(port, check & 0xFF);
    x->deadline = now_ms() + ANSWER_WAIT;
}

/* Sends the next block, or EOT after the last one. */
static void send_next(int port, Transfer *x)
{
    long size = x->oneK && x->crc ? 1024 : 128;
    x->retries = 0;
    if ((long)x->packet * size >= x->size) {
        SioPutc(port, EOT);
        x->state = WAIT_EOT_ACK;
        x->deadline = now_ms() + ANSWER_WAIT;
        return;
    }
    x->packet++;
    x->state = WAIT_ACK;
    send_block(port, x);
}

/* The last block or EOT again, after a NAK or a timeout. */
static void resend(int port, Transfer *x, int error)
{
    if (++x->retries > RETRIES) {
        cancel(port, x, error);
    } else if (x->state == WAIT_EOT_ACK) {
        SioPutc(port, EOT);
        x->deadline = now_ms() + ANSWER_WAIT;
    } else {
        send_block(port, x);
    }
}

int xyStartTx(int port, const char *fileName, int oneKflag, int batch)
{
    Transfer *x = get(port);
    FILE *f;
    (void)batch;
    if (!x) return XY_PORT_RANGE_ERROR;
    if (x->state != XY_IDLE) return XY_ALREADY_ACTIVE_ERROR;
    f = fopen(fileName, "rb");
    if (!f) return errno == ENOENT ? XY_NO_SUCH_FILE_ERROR : XY_CANNOT_OPEN_ERROR;
    fseek(f, 0, SEEK_END);
    x->size = ftell(f);
    rewind(f);
    x->data = x->size > 0 ? malloc(x->size) : NULL;
    if (x->size <= 0 || !x->data || fread(x->data, 1, x->size, f) != (size_t)x->size) {
        fclose(f);
        free(x->data);
        x->data = NULL;
        return x->size <= 0 ? XY_EMPTY_FILE_ERROR : XY_CANNOT_OPEN_ERROR;
    }
    fclose(f);
    x->oneK = oneKflag;
    x->packet = 0;
    x->error = 0;
    x->state = WAIT_START;
    x->deadline = now_ms() + STARTUP_WAIT;
    return 0;
}

/* Runs the transfer for up to 100 ms; returns its state, XY_IDLE once it has ended. */
int xyDriver(int port)
{
    Transfer *x = get(port);
    long long end = now_ms() + 100;
    if (!x) return XY_PORT_RANGE_ERROR;
    while (x->state != XY_IDLE && now_ms() < end) {
        int c = SioGetc(port);
        if (c == WSC_NO_DATA || c < 0) {
            if (now_ms() >= x->deadline) {
                if (x->state == WAIT_START) cancel(port, x, XY_NO_STARTUP_CHAR_ERROR);
                else resend(port, x, x->state == WAIT_EOT_ACK ? XY_NO_EOT_ACK_ERROR : XY_TIMED_OUT_ERROR);
            } else {
                usleep(1000);
            }
        } else if (c == CAN) {
            finish(x, XY_CANCELLED_ERROR);
        } else if (x->state == WAIT_START) {
            if (c == 'C' || c == NAK) {
                x->crc = c == 'C';
                send_next(port, x);
            }
        } else if (c == ACK) {
            if (x->state == WAIT_EOT_ACK) finish(x, 0);
            else send_next(port, x);
        } else if (c == NAK) {
            resend(port, x, x->state == WAIT_EOT_ACK ? XY_NO_EOT_ACK_ERROR : XY_RETRIES_ERROR);
        }
    }
    return x->state;
}

int xyAbort(int port)
{
    Transfer *x = get(port);
    if (!x) return XY_PORT_RANGE_ERROR;
    if (x->state != XY_IDLE) cancel(port, x, XY_ABORTED_ERROR);
    return 0;
}

int xyGetParameter(int port, int parmName)
{
    Transfer *x = get(port);
    if (!x) return XY_PORT_RANGE_ERROR;
    switch (parmName) {
    case XY_GET_ERROR_CODE: return x->error;
    case XY_GET_PACKET: return x->packet;
    case XY_GET_STATE: return x->state;
    case XY_GET_FILE_SIZE: return (int)x->size;
    }
    return XY_UNKNOWN_ERROR;
}
