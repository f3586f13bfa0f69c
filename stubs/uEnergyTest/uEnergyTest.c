/* Stand-in for the low-energy chip's test engine, uEnergyTest.dll, which can't be had: a small
 * engine that keeps the state the calls set and answers from it. The chip it talks to is chosen
 * by the environment variable UENERGYTEST_CHIP: 100x, 101x (ptest firmware) or 102x (UCI
 * firmware); 101x by default. Built with gcc as an ELF file named uEnergyTest.dll beside the exe.
 * Results: 0 success, else an error whose text uetGetLastError gives.
 *
 * A ptest firmware file (.xbv) holds one line: "<chip> build=<id> cs=<version> api=<hex>", where
 * <chip> is rob (100x) or bdk (101x). A CS file holds a line "cs_version=<n>". */
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

#define ERR 2

typedef struct engine {
    char trans[64];
    char error[256];
    uint16_t chip_id;
    int uci;
    char loaded[128];             /* build info of the firmware running */
    int cs_version;               /* -1 while the CS cache is empty */
    uint16_t otau_version;
    uint32_t otau_offset;
    uint8_t flash_clock, flash_miso;
    uint16_t xtal_trim;
    uint8_t power;
    enum { IDLE, CW, TX, RX } radio;
    uint8_t channel;
    uint16_t tx_packets;
    struct timespec started;
    uint64_t pio_dir, pio_state;
    uint16_t aio[4];
    uint32_t led_mask;
    uint8_t led_mode;
    struct engine *next;          /* the engine opened before this one */
} engine_t;

static engine_t *open_engines;    /* the engines open, the newest first */

static char last_error[256] = "";
static const char *transports[][2] = { { "USB SPI (0)", "SPITRANS=USB SPIPORT=0" }, { "USB SPI (1)", "SPITRANS=USB SPIPORT=1" } };

static int fail(engine_t *e, const char *format, ...)
{
    va_list args;
    va_start(args, format);
    vsnprintf(e ? e->error : last_error, sizeof last_error, format, args);
    va_end(args);
    return ERR;
}

static int ok(engine_t *e) { e->error[0] = 0; return 0; }

/* The engine of a handle that is open, else NULL: a closed handle is refused as the engine would. */
static engine_t *opened(void *h)
{
    engine_t *e;
    for (e = open_engines; e && e != h; e = e->next)
        ;
    return e;
}

#define ENGINE(h) engine_t *e = opened(h); if (!e) return fail(NULL, "Invalid handle")

static double ms_since(struct timespec *t)
{
    struct timespec now;
    clock_gettime(CLOCK_MONOTONIC, &now);
    return (now.tv_sec - t->tv_sec) * 1e3 + (now.tv_nsec - t->tv_nsec) / 1e6;
}

/* ---- engine and connection ---- */

int uetGetVersionInfo(uint16_t *major, uint16_t *minor, uint16_t *patch, uint16_t *build)
{
    *major = 2; *minor = 5; *patch = 0; *build = 17;
    return 0;
}

/* The transports as two comma-separated lists; too small a buffer answers the length needed. */
int uetGetTransports(uint16_t *max_length, char *keys, char *values, uint16_t *count)
{
    char k[256] = "", v[256] = "";
    size_t i, n = sizeof transports / sizeof transports[0];
    for (i = 0; i < n; i++) {
        strcat(k, i ? "," : ""); strcat(k, transports[i][0]);
        strcat(v, i ? "," : ""); strcat(v, transports[i][1]);
    }
    if (strlen(k) + 1 > *max_length || strlen(v) + 1 > *max_length) {
        *max_length = (uint16_t)(strlen(k) > strlen(v) ? strlen(k) + 1 : strlen(v) + 1);
        return fail(NULL, "Buffer too small");
    }
    strcpy(keys, k);
    strcpy(values, v);
    *count = (uint16_t)n;
    return 0;
}

int uetOpen(const char *trans, const char *ptest, void **handle)
{
    const char *chip = getenv("UENERGYTEST_CHIP");
    size_t i;
    engine_t *e;
    *handle = NULL;
    for (i = 0; i < sizeof transports / sizeof transports[0]; i++)
        if (trans && strcmp(trans, transports[i][1]) == 0)
            break;
    if (i == sizeof transports / sizeof transports[0])
        return fail(NULL, "No device on transport %s", trans ? trans : "(none)");
    e = calloc(1, sizeof *e);
    snprintf(e->trans, sizeof e->trans, "%s", trans);
    chip = chip && *chip ? chip : "101x";
    e->uci = strcmp(chip, "102x") == 0;
    e->chip_id = e->uci ? 0x0036 : strcmp(chip, "100x") == 0 ? 0x302B : 0x412B;
    snprintf(e->loaded, sizeof e->loaded, e->uci ? "uci_fw build=4321" : "%s_ptest_flashed build=100 cs=3 api=0x00010000",
             e->chip_id == 0x302B ? "rob" : "bdk");
    e->cs_version = -1;
    e->flash_clock = 3; e->flash_miso = 4;
    e->power = e->uci ? 8 : 4;
    e->next = open_engines;
    open_engines = e;
    *handle = e;
    return 0;
}

int uetClose(void *handle)
{
    engine_t **p;
    ENGINE(handle);
    for (p = &open_engines; *p != e; p = &(*p)->next)
        ;
    *p = e->next;
    free(e);
    return 0;
}

const char *uetGetLastError(void *handle)
{
    engine_t *e = opened(handle);
    return e ? e->error : last_error;
}

int uetGetChipId(void *handle, uint16_t *id) { ENGINE(handle); *id = e->chip_id; return ok(e); }

/* ---- firmware ---- */

static unsigned field(const char *info, const char *name, int base)
{
    const char *at = strstr(info, name);
    return at ? (unsigned)strtoul(at + strlen(name), NULL, base) : 0;
}

static int copy_info(engine_t *e, const char *info, uint16_t *length, char *buffer)
{
    if (strlen(info) + 1 > *length) {
        *length = (uint16_t)(strlen(info) + 1);
        return fail(e, "Buffer too small");
    }
    strcpy(buffer, info);
    return ok(e);
}

int uetGetFwBuildId(void *handle, uint16_t *id)
{
    ENGINE(handle);
    if (!e->uci)
        return fail(e, "Not supported by ptest firmware");
    *id = (uint16_t)field(e->loaded, "build=", 10);
    return ok(e);
}

int uetGetFwBuildInfo(void *handle, uint16_t *length, char *info)
{
    ENGINE(handle);
    if (!e->uci)
        return fail(e, "Not supported by ptest firmware");
    return copy_info(e, e->loaded, length, info);
}

int uetGetUciVersion(void *handle, uint16_t *version)
{
    ENGINE(handle);
    if (!e->uci)
        return fail(e, "Not supported by ptest firmware");
    *version = 0x0102;
    return ok(e);
}

/* The build information of a ptest firmware file, or of the firmware running when there is none. */
static int ptest_info(engine_t *e, const char *file, char *info, size_t size)
{
    FILE *f;
    if (!file || !*file) {
        snprintf(info, size, "%s", e->loaded);
        return 0;
    }
    f = fopen(file, "r");
    if (!f)
        return fail(e, "Cannot open firmware file %s", file);
    if (!fgets(info, (int)size, f)) {
        fclose(f);
        return fail(e, "Firmware file %s is empty", file);
    }
    fclose(f);
    info[strcspn(info, "\r\n")] = 0;
    return 0;
}

int uetGetPtFwBuildInfo(void *handle, const char *file, uint16_t *length, char *buffer)
{
    char info[128];
    ENGINE(handle);
    if (ptest_info(e, file, info, sizeof info))
        return ERR;
    return copy_info(e, info, length, buffer);
}

/* A decimal field ("name=") of the build information of a ptest firmware file. */
static int ptest_number(void *handle, const char *file, const char *name, uint16_t *value)
{
    char info[128];
    ENGINE(handle);
    if (ptest_info(e, file, info, sizeof info))
        return ERR;
    *value = (uint16_t)field(info, name, 10);
    return ok(e);
}

int uetGetPtFwBuildId(void *handle, const char *file, uint16_t *id)
{
    return ptest_number(handle, file, "build=", id);
}

int uetGetPtFwCsVersion(void *handle, const char *file, uint16_t *version)
{
    return ptest_number(handle, file, "cs=", version);
}

int uetGetPtFwApiVersion(void *handle, uint32_t *version)
{
    ENGINE(handle);
    *version = field(e->loaded, "api=", 16);
    return ok(e);
}

/* Loads a ptest firmware file (or restarts the one flashed on the chip); with cacheLoadType 1 the
 * CS cache goes with it and must be loaded. */
int uetLoadPtFirmware(void *handle, const char *file, uint8_t cache_load_type)
{
    char info[128];
    ENGINE(handle);
    if (e->uci)
        return fail(e, "The chip runs UCI firmware");
    if (ptest_info(e, file, info, sizeof info))
        return ERR;
    if (strncmp(info, "rob", 3) != 0 && strncmp(info, "bdk", 3) != 0)
        return fail(e, "Not a ptest firmware file");
    if (cache_load_type == 1 && e->cs_version < 0)
        return fail(e, "The CS cache is empty");
    snprintf(e->loaded, sizeof e->loaded, "%s", info);
    e->radio = IDLE;
    return ok(e);
}

/* ---- configuration store cache ---- */

int uetCsCacheOtauApp(void *handle, uint16_t otau_version, uint32_t app_offset)
{
    ENGINE(handle);
    if (otau_version == 0 && app_offset == 0)
        return fail(e, "Neither an OTAU version nor an application offset given");
    if (otau_version != 0 && (otau_version < 5 || otau_version > 7))
        return fail(e, "OTAU version %u is not supported", otau_version);
    e->otau_version = otau_version;
    e->otau_offset = app_offset;
    return ok(e);
}

int uetNvmSetSFlashPios(void *handle, uint8_t clock, uint8_t miso, uint8_t reserved)
{
    ENGINE(handle);
    if (clock == miso || clock > 31 || miso > 31)
        return fail(e, "Invalid flash PIOs %u and %u", clock, miso);
    e->flash_clock = clock;
    e->flash_miso = miso;
    return ok(e);
}

/* The chip's NVM holds CS version 3 (EEPROM) or 4 (SPI flash). */
int uetCsCacheReadFromChip(void *handle, uint8_t nvm_type, uint8_t verify)
{
    ENGINE(handle);
    if (nvm_type != 1 && nvm_type != 2)
        return fail(e, "Unknown NVM type %u", nvm_type);
    e->cs_version = nvm_type == 1 ? 3 : 4;
    return ok(e);
}

int uetCsCacheReadFromFile(void *handle, const char *file)
{
    char line[128];
    FILE *f;
    ENGINE(handle);
    f = file && *file ? fopen(file, "r") : NULL;
    if (!f)
        return fail(e, "Cannot open CS file %s", file ? file : "");
    e->cs_version = -1;
    while (fgets(line, sizeof line, f))
        if (strncmp(line, "cs_version=", 11) == 0)
            e->cs_version = atoi(line + 11);
    fclose(f);
    if (e->cs_version < 0)
        return fail(e, "CS file %s has no version", file);
    return ok(e);
}

int uetCsCacheGetVersion(void *handle, uint16_t *version)
{
    ENGINE(handle);
    if (e->cs_version < 0)
        return fail(e, "The CS cache is empty");
    *version = (uint16_t)e->cs_version;
    return ok(e);
}

/* ---- radio ---- */

static int channel_ok(engine_t *e, uint8_t channel)
{
    if (channel > 39) {
        fail(e, "Channel %u out of range (0-39)", channel);
        return 0;
    }
    return 1;
}

int uetRadCwStart(void *handle, uint8_t channel, uint16_t freq)
{
    ENGINE(handle);
    if (!channel_ok(e, channel))
        return ERR;
    if (freq != 0 && (freq < 2402 || freq > 2480))
        return fail(e, "Frequency %u MHz out of range", freq);
    e->radio = CW;
    e->channel = channel;
    return ok(e);
}

int uetRadStop(void *handle) { ENGINE(handle); e->radio = IDLE; return ok(e); }

int uetRadSetXtalTrim(void *handle, uint16_t trim)
{
    ENGINE(handle);
    if (trim > 63)
        return fail(e, "Trim %u out of range (0-63)", trim);
    e->xtal_trim = trim;
    return ok(e);
}

int uetRadCalcXtalOffset(void *handle, double nominal, double actual, int16_t *ppm)
{
    double offset;
    ENGINE(handle);
    if (nominal <= 0 || actual <= 0)
        return fail(e, "Frequencies must be above zero");
    offset = (actual - nominal) / nominal * 1e6;
    if (offset < -32768 || offset > 32767)
        return fail(e, "Offset out of range");
    *ppm = (int16_t)(offset < 0 ? offset - 0.5 : offset + 0.5);
    return ok(e);
}

int uetRadTxSetPowerLevel(void *handle, uint8_t level)
{
    ENGINE(handle);
    if (level > (e->uci ? 15 : 7))
        return fail(e, "Power level %u out of range (0-%u)", level, e->uci ? 15 : 7);
    e->power = level;
    return ok(e);
}

/* Packets go out one every 625 us; with a count of 0 they go until the radio stops. */
int uetRadTxStart(void *handle, uint8_t channel, uint8_t length, uint8_t payload, uint16_t packets)
{
    ENGINE(handle);
    if (!channel_ok(e, channel))
        return ERR;
    if (length > 37 || payload > 7)
        return fail(e, "Invalid packet length %u or payload type %u", length, payload);
    e->radio = TX;
    e->channel = channel;
    e->tx_packets = packets;
    clock_gettime(CLOCK_MONOTONIC, &e->started);
    return ok(e);
}

int uetRadTxGetPkts(void *handle, uint16_t *left)
{
    double sent;
    ENGINE(handle);
    if (e->radio != TX)
        return fail(e, "No packet transmit test running");
    sent = ms_since(&e->started) / 0.625;
    *left = sent >= e->tx_packets ? 0 : (uint16_t)(e->tx_packets - sent);
    return ok(e);
}

int uetRadRxStart(void *handle, uint8_t channel)
{
    ENGINE(handle);
    if (!channel_ok(e, channel))
        return ERR;
    e->radio = RX;
    e->channel = channel;
    clock_gettime(CLOCK_MONOTONIC, &e->started);
    return ok(e);
}

static uint16_t rx_packets(engine_t *e)
{
    double n = ms_since(&e->started) / 0.625;
    return n > 65535 ? 65535 : (uint16_t)n;
}

int uetRadRxGetPkts(void *handle, uint16_t *packets)
{
    ENGINE(handle);
    if (e->radio != RX)
        return fail(e, "No receive test running");
    *packets = rx_packets(e);
    return ok(e);
}

/* The signal is weaker towards the top of the band; about one packet in a hundred fails its CRC. */
int uetRadRxGetResults(void *handle, uint16_t *packets, int16_t *rssi, int32_t *crc_errors)
{
    ENGINE(handle);
    if (e->radio != RX)
        return fail(e, "No receive test running");
    *packets = rx_packets(e);
    *rssi = (int16_t)(-45 - e->channel / 4);
    *crc_errors = *packets / 100;
    return ok(e);
}

/* ---- PIO, AIO, LED and UART ---- */

int uetPioAssign(void *handle, uint32_t mask, uint32_t direction) { ENGINE(handle); e->pio_dir = (e->pio_dir & ~(uint64_t)mask) | (direction & mask); return ok(e); }
int uetPioAssign64(void *handle, uint64_t mask, uint64_t direction)
{
    ENGINE(handle);
    if (!e->uci)
        return fail(e, "64-bit PIO commands need UCI firmware");
    e->pio_dir = (e->pio_dir & ~mask) | (direction & mask);
    return ok(e);
}

/* Only lines assigned as outputs can be set. */
int uetPioSet64(void *handle, uint64_t mask, uint64_t state)
{
    ENGINE(handle);
    if (mask & ~e->pio_dir)
        return fail(e, "PIO lines 0x%llx are not outputs", (unsigned long long)(mask & ~e->pio_dir));
    e->pio_state = (e->pio_state & ~mask) | (state & mask);
    return ok(e);
}

int uetPioSet(void *handle, uint32_t mask, uint32_t state) { return uetPioSet64(handle, mask, state); }

int uetPioGet64(void *handle, uint64_t *direction, uint64_t *state)
{
    ENGINE(handle);
    *direction = e->pio_dir;
    *state = e->pio_state;
    return ok(e);
}

int uetPioGet(void *handle, uint32_t *direction, uint32_t *state)
{
    ENGINE(handle);
    *direction = (uint32_t)e->pio_dir;
    *state = (uint32_t)e->pio_state;
    return ok(e);
}

int uetAioSet(void *handle, uint8_t line, uint16_t mv)
{
    ENGINE(handle);
    if (line > 3 || mv > 1350)
        return fail(e, "AIO %u can't be set to %u mV (AIO 0-3, 0-1350 mV)", line, mv);
    e->aio[line] = mv;
    return ok(e);
}

int uetAioGet(void *handle, uint8_t line, uint16_t *mv)
{
    ENGINE(handle);
    if (line > 3)
        return fail(e, "AIO %u out of range (0-3)", line);
    *mv = e->aio[line];
    return ok(e);
}

int uetLedSet(void *handle, uint32_t mask, uint8_t mode, uint16_t interval, uint8_t brightness)
{
    ENGINE(handle);
    if (mode > 3 || brightness > 100)
        return fail(e, "Invalid LED mode %u or brightness %u", mode, brightness);
    e->led_mask = mask;
    e->led_mode = mode;
    return ok(e);
}

int uetLedSetSingle(void *handle, uint8_t pio, uint8_t mode, uint16_t interval, uint8_t brightness)
{
    ENGINE(handle);
    if (pio > 31)
        return fail(e, "PIO %u out of range", pio);
    return uetLedSet(handle, pio == 0 ? 0xFFFFFFFFu : 1u << pio, mode, interval, brightness);
}

/* The loopback answers on COM1 to COM9 at the baud rates the chip's UART can make. */
int uetUartLbTest(void *handle, const char *port, uint32_t baud)
{
    static const uint32_t rates[] = { 2400, 9600, 19200, 38400, 57600, 115200, 230400, 460800, 921600, 1382400, 1843200, 2764800, 3686400, 5529600 };
    size_t i;
    ENGINE(handle);
    if (!port || strncmp(port, "COM", 3) != 0 || atoi(port + 3) < 1 || atoi(port + 3) > 9)
        return fail(e, "No loopback on port %s", port ? port : "");
    for (i = 0; i < sizeof rates / sizeof rates[0] && rates[i] != baud; i++)
        ;
    if (i == sizeof rates / sizeof rates[0])
        return fail(e, "Baud rate %u not supported", baud);
    return ok(e);
}

int uetUartLbConfigurableTest(void *handle, const char *port, uint32_t baud, uint8_t tx, uint8_t rx, uint8_t rts, uint8_t cts, uint8_t flags)
{
    ENGINE(handle);
    if (tx == rx)
        return fail(e, "TX and RX PIOs must differ");
    return uetUartLbTest(handle, port, baud);
}
