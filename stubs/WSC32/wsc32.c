/* Stand-in for the Windows serial library WSC32.DLL (declared in 001's wsc32.vb), mapped in by the
   dllmap in RoborunPlus.exe.config. Only what frmUpdateFirmware calls: SioReset, SioBaud, SioParms,
   SioPutc, SioGetc, SioRxClear and SioDone, doing real I/O on a Linux serial device. Port codes are
   zero-based (COMn is n - 1); code n - 1 opens /dev/ttyUSB<n>, /dev/ttyACM<n> or /dev/ttyS<n>,
   the first that exists. libxym32.so (stubs/XYM32) sends its XMODEM traffic through these calls. */
#include <fcntl.h>
#include <stdio.h>
#include <termios.h>
#include <unistd.h>

#define PORTS 256
#define IE_BADID -1
#define IE_OPEN -2
#define IE_NOPEN -3
#define IE_BYTESIZE -11
#define IE_BAUDRATE -12
#define WSC_NO_DATA -100
#define WSC_RANGE -101

static int fds[PORTS];   /* open descriptor + 1, 0 when closed */

static int port_fd(int port)
{
    return port >= 0 && port < PORTS ? fds[port] - 1 : -1;
}

int SioReset(int port, int rxQueSize, int txQueSize)
{
    static const char *names[] = { "/dev/ttyUSB%d", "/dev/ttyACM%d", "/dev/ttyS%d" };
    char path[32];
    struct termios t;
    (void)rxQueSize; (void)txQueSize;
    if (port < 0 || port >= PORTS) return IE_BADID;
    if (fds[port]) return IE_OPEN;
    for (int i = 0; i < 3; i++) {
        snprintf(path, sizeof path, names[i], port + 1);
        if (access(path, F_OK) != 0) continue;
        int fd = open(path, O_RDWR | O_NOCTTY | O_NONBLOCK);
        if (fd < 0 || tcgetattr(fd, &t) != 0) break;
        cfmakeraw(&t);
        t.c_cflag |= CLOCAL | CREAD;
        tcsetattr(fd, TCSANOW, &t);
        fds[port] = fd + 1;
        return 0;
    }
    return IE_OPEN;
}

int SioBaud(int port, int baudCode)
{
    static const speed_t speeds[] = { B110, B300, B1200, B2400, B4800, B9600, B19200, B38400, B57600, B115200 };
    struct termios t;
    int fd = port_fd(port);
    if (fd < 0) return IE_NOPEN;
    if (baudCode < 0 || baudCode > 9) return IE_BAUDRATE;
    tcgetattr(fd, &t);
    cfsetispeed(&t, speeds[baudCode]);
    cfsetospeed(&t, speeds[baudCode]);
    return tcsetattr(fd, TCSANOW, &t) == 0 ? 0 : IE_BAUDRATE;
}

/* parity: none, odd, even (mark and space are taken as none); stopBits: 0 one, 1 or 2 two; wordLength 5-8 */
int SioParms(int port, int parity, int stopBits, int wordLength)
{
    static const tcflag_t sizes[] = { CS5, CS6, CS7, CS8 };
    struct termios t;
    int fd = port_fd(port);
    if (fd < 0) return IE_NOPEN;
    if (wordLength < 5 || wordLength > 8) return IE_BYTESIZE;
    if (parity < 0 || parity > 4 || stopBits < 0 || stopBits > 2) return WSC_RANGE;
    tcgetattr(fd, &t);
    t.c_cflag &= ~(CSIZE | PARENB | PARODD | CSTOPB);
    t.c_cflag |= sizes[wordLength - 5];
    if (parity == 1 || parity == 2) t.c_cflag |= PARENB | (parity == 1 ? PARODD : 0);
    if (stopBits) t.c_cflag |= CSTOPB;
    return tcsetattr(fd, TCSANOW, &t) == 0 ? 0 : WSC_RANGE;
}

/* Returns the byte (0-255), or WSC_NO_DATA when none is waiting. */
int SioGetc(int port)
{
    unsigned char c;
    int fd = port_fd(port);
    if (fd < 0) return IE_NOPEN;
    return read(fd, &c, 1) == 1 ? c : WSC_NO_DATA;
}

/* Returns 1 when the byte was queued. */
int SioPutc(int port, int ch)
{
    unsigned char c = (unsigned char)ch;
    int fd = port_fd(port);
    if (fd < 0) return IE_NOPEN;
    for (int tries = 0; tries < 1000; tries++) {
        if (write(fd, &c, 1) == 1) return 1;
        usleep(1000);
    }
    return 0;
}

int SioRxClear(int port)
{
    int fd = port_fd(port);
    if (fd < 0) return IE_NOPEN;
    return tcflush(fd, TCIFLUSH) == 0 ? 0 : IE_NOPEN;
}

int SioDone(int port)
{
    int fd = port_fd(port);
    if (fd < 0) return IE_NOPEN;
    close(fd);
    fds[port] = 0;
    return 0;
}
