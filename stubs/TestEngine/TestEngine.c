/* Stand-in for the chip's radio test engine, TestEngine.dll, which can't be had: a small engine
 * that keeps the state the calls set and answers from it. The chip it talks to is chosen by the
 * environment variable TESTENGINE_CHIP: BC5 or BC7 (BC04 family, 1) or HYDRA (family 4); BC5 by
 * default. Built with gcc as an ELF file named TestEngine.dll beside the exe.
 * Results: 1 success, 0 failure, 2 not supported on this chip, -1 invalid handle. */
#include <math.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

#define OK 1
#define FAIL 0
#define UNSUPPORTED 2
#define BAD_HANDLE (-1)
#define MAX_ENGINES 4
#define MAX_KEYS 16
#define SPI 16
#define PSKEY_ANA_FTRIM 502
#define PSKEY_ANA_FTRIM_OFFSET 9619

enum mode { IDLE, TX, RX, BER, LOOPBACK, AUDIO, DEEP_SLEEP };

typedef struct {
    int open, transport, family, faulted, connectable, dut;
    char name[16];
    uint32_t last_error;
    /* radio */
    enum mode mode;
    uint16_t lo_freq, int_pa, ext_pa, atten, lo_level, iq_trim, tx_trim, ftrim;
    uint8_t hi_side;
    int16_t mod_freq, tx_power;
    uint16_t pkt_type, pkt_size, txrx_us, report_s;
    uint32_t ber_samples;
    uint32_t packets, bits, bit_errors;
    /* ble */
    uint16_t ble_cmd;
    uint8_t ble_channel;
    struct timespec ble_start;
    /* pio and persistent store */
    uint32_t pio_map, pio_dir, pio_value;
    uint16_t key[MAX_KEYS], key_value[MAX_KEYS];
    int keys;
} engine_t;

static engine_t engines[MAX_ENGINES];

static engine_t *get(uint32_t h)
{
    return (h >= 1 && h <= MAX_ENGINES && engines[h - 1].open) ? &engines[h - 1] : NULL;
}

#define ENGINE(h) engine_t *e = get(h); if (!e) return BAD_HANDLE

static int result(engine_t *e, int r)
{
    e->last_error = r == OK ? 0 : (uint32_t)(r == UNSUPPORTED ? 2 : 1);
    return r;
}

static int bc04(engine_t *e) { return e->family == 1; }

static uint16_t *ps_key(engine_t *e, uint16_t key)
{
    int i;
    for (i = 0; i < e->keys; i++)
        if (e->key[i] == key)
            return &e->key_value[i];
    return NULL;
}

/* What a reset clears: the radio and the PIO lines; the persistent store stays. */
static void reset(engine_t *e)
{
    e->mode = IDLE;
    e->faulted = e->connectable = e->dut = 0;
    e->lo_freq = 2441; e->int_pa = 0x32; e->ext_pa = 0xFF; e->atten = 0; e->hi_side = 0;
    e->lo_level = 13; e->iq_trim = 329; e->tx_trim = 7; e->tx_power = 0; e->mod_freq = 0;
    e->pkt_type = 4; e->pkt_size = 27; e->txrx_us = 1250; e->report_s = 1; e->ber_samples = 1600000;
    e->packets = e->bits = e->bit_errors = 0;
    e->ble_cmd = 0;
    e->pio_map = e->pio_dir = e->pio_value = 0;
    e->ftrim = ps_key(e, PSKEY_ANA_FTRIM) ? *ps_key(e, PSKEY_ANA_FTRIM) : 32;
}

/* ---- opening the engine: the transport is a TransportTypes value ---- */

uint32_t teOpen(int transport, const char *port, int baud)
{
    int i;
    const char *chip = getenv("TESTENGINE_CHIP");
    if (!port || !*port)
        return 0;
    for (i = 0; i < MAX_ENGINES && engines[i].open; i++)
        ;
    if (i == MAX_ENGINES)
        return 0;
    engine_t *e = &engines[i];
    memset(e, 0, sizeof *e);
    strncpy(e->name, chip && *chip ? chip : "BC5", sizeof e->name - 1);
    e->family = strcmp(e->name, "HYDRA") == 0 ? 4 : 1;
    e->transport = transport;
    if (bc04(e)) {
        e->key[e->keys] = PSKEY_ANA_FTRIM; e->key_value[e->keys++] = 32;
        e->key[e->keys] = PSKEY_ANA_FTRIM_OFFSET; e->key_value[e->keys++] = 0;
    }
    e->open = 1;
    reset(e);
    return i + 1;
}

int teClose(uint32_t h) { ENGINE(h); e->open = 0; return OK; }
int teGetChipFamily(uint32_t h) { ENGINE(h); return e->family; }
int teSupportsHq(uint32_t h) { ENGINE(h); return e->transport != SPI; }

int teGetChipName(uint32_t h, char *buf, int len)
{
    ENGINE(h);
    strncpy(buf, e->name, len - 1);
    buf[len - 1] = 0;
    return OK;
}

int teGetChipVersion(uint32_t h, uint16_t *version)
{
    ENGINE(h);
    *version = e->family == 4 ? 0x4a00 : strcmp(e->name, "BC7") == 0 ? 0x3a00 : 0x2a00;
    return result(e, OK);
}

/* The last error of a handle; an unknown handle answers 0xFFFFFFFF. */
uint32_t teGetLastError(uint32_t h)
{
    engine_t *e = get(h);
    return e ? e->last_error : 0xFFFFFFFFu;
}

/* ---- resets and BCCMDs ---- */

int bccmdSetColdReset(uint32_t h, int timeout) { ENGINE(h); reset(e); return result(e, OK); }

/* A warm reset runs through the firmware, which doesn't answer after a provoked fault. */
int bccmdSetWarmReset(uint32_t h, int timeout)
{
    ENGINE(h);
    if (e->faulted)
        return result(e, FAIL);
    reset(e);
    return result(e, OK);
}

int bccmdProvokeFault(uint32_t h, uint16_t fault) { ENGINE(h); e->faulted = fault != 0; return result(e, OK); }

int bccmdEnableDeviceConnect(uint32_t h)
{
    ENGINE(h);
    if (e->connectable)
        return result(e, UNSUPPORTED);
    e->connectable = 1;
    return result(e, OK);
}

int bccmdEnableDeviceUnderTestMode(uint32_t h) { ENGINE(h); e->dut = 1; e->mode = IDLE; return result(e, OK); }

int bccmdGetPio(uint32_t h, uint16_t *mask, uint16_t *values)
{
    ENGINE(h);
    *mask = (uint16_t)e->pio_dir;
    *values = (uint16_t)e->pio_value;
    return result(e, OK);
}

int bccmdSetPio(uint32_t h, uint16_t mask, uint16_t values)
{
    ENGINE(h);
    e->pio_dir |= mask;
    e->pio_value = (e->pio_value & ~(uint32_t)mask) | (values & mask);
    return result(e, OK);
}

/* 32-bit PIO commands are not supported by the BC5. */
int bccmdMapPio32(uint32_t h, uint32_t mask, uint32_t pios, uint32_t *err_lines)
{
    ENGINE(h);
    if (strcmp(e->name, "BC5") == 0)
        return result(e, UNSUPPORTED);
    e->pio_map = (e->pio_map & ~mask) | (pios & mask);
    *err_lines = 0;
    return result(e, OK);
}

int bccmdGetPio32(uint32_t h, uint32_t *direction, uint32_t *value)
{
    ENGINE(h);
    if (strcmp(e->name, "BC5") == 0)
        return result(e, UNSUPPORTED);
    *direction = e->pio_dir;
    *value = e->pio_value;
    return result(e, OK);
}

/* Lines not mapped as PIO can't be set and come back in err_lines. */
int bccmdSetPio32(uint32_t h, uint32_t mask, uint32_t direction, uint32_t value, uint32_t *err_lines)
{
    ENGINE(h);
    if (strcmp(e->name, "BC5") == 0)
        return result(e, UNSUPPORTED);
    *err_lines = mask & ~e->pio_map;
    if (*err_lines)
        return result(e, FAIL);
    e->pio_dir = (e->pio_dir & ~mask) | (direction & mask);
    e->pio_value = (e->pio_value & ~mask) | (value & mask);
    return result(e, OK);
}

/* ---- persistent store ---- */

int psRead(uint32_t h, uint16_t key, uint16_t store, uint16_t len, uint16_t *data, uint16_t *storage)
{
    ENGINE(h);
    uint16_t *v = ps_key(e, key);
    if (!v || len < 1)
        return result(e, FAIL);
    data[0] = *v;
    *storage = store;
    return result(e, OK);
}

int psReadXtalOffset(uint32_t h, int16_t *offset)
{
    ENGINE(h);
    uint16_t *v = ps_key(e, PSKEY_ANA_FTRIM_OFFSET);
    if (!v)
        return result(e, FAIL);
    *offset = (int16_t)*v;
    return result(e, OK);
}

int psWriteXtalOffset(uint32_t h, int16_t offset)
{
    ENGINE(h);
    uint16_t *v = ps_key(e, PSKEY_ANA_FTRIM_OFFSET);
    if (!v)
        return result(e, FAIL);
    *v = (uint16_t)offset;
    return result(e, OK);
}

/* The offset is the frequency error in units of 1/16 ppm. */
int radiotestCalcXtalOffset(double nominal, double actual, int16_t *offset)
{
    double units;
    if (nominal == 0 || actual == 0)
        return FAIL;
    units = (actual - nominal) / nominal * 1e6 * 16;
    if (units < -32768 || units > 32767)
        return FAIL;
    *offset = (int16_t)lround(units);
    return OK;
}

/* ---- radio configuration ---- */

#define SET(name, field, type) int name(uint32_t h, type v) { ENGINE(h); e->field = v; return result(e, OK); }
SET(radiotestCfgTxPower, tx_power, int16_t)
SET(radiotestCfgXtalFtrim, ftrim, uint16_t)
SET(radiotestCfgIqTrim, iq_trim, uint16_t)
SET(radiotestCfgTxTrim, tx_trim, uint16_t)
SET(radiotestCfgLoLvl, lo_level, uint16_t)

int radiotestCfgFreq(uint32_t h, uint16_t txrx_us, uint16_t loopback_us, uint16_t report_s)
{
    ENGINE(h);
    if (txrx_us == 0)
        return result(e, FAIL);
    e->txrx_us = txrx_us;
    e->report_s = report_s;
    return result(e, OK);
}

int radiotestCfgFreqMs(uint32_t h, uint16_t txrx_us, uint16_t loopback_us, uint16_t report_ms)
{
    return radiotestCfgFreq(h, txrx_us, loopback_us, (uint16_t)((report_ms + 999) / 1000));
}

int radiotestCfgPkt(uint32_t h, uint16_t type, uint16_t size)
{
    ENGINE(h);
    if (type > 15 || size == 0)
        return result(e, FAIL);
    e->pkt_type = type;
    e->pkt_size = size;
    return result(e, OK);
}

int radiotestCfgBitError(uint32_t h, uint32_t samples, uint8_t reset_counts)
{
    ENGINE(h);
    e->ber_samples = samples;
    if (reset_counts)
        e->bits = e->bit_errors = e->packets = 0;
    return result(e, OK);
}

int radiotestCfgTxPaAtten(uint32_t h, int16_t atten) { ENGINE(h); return result(e, bc04(e) ? OK : UNSUPPORTED); }
int radiotestCfgTxIf(uint32_t h, int16_t offset) { ENGINE(h); return result(e, OK); }
int radiotestCfgUapLap(uint32_t h, uint16_t uap, uint32_t lap) { ENGINE(h); return result(e, uap <= 0xFF && lap <= 0xFFFFFF ? OK : FAIL); }

int radiotestCfgHoppingSeq(uint32_t h, const uint16_t *channels)
{
    ENGINE(h);
    return result(e, channels[4] <= 0x7FFF ? OK : FAIL);
}

/* ---- radio tests ---- */

static int start(engine_t *e, enum mode mode, uint16_t freq)
{
    if (freq < 2402 || freq > 2480)
        return result(e, FAIL);
    e->mode = mode;
    e->lo_freq = freq;
    e->packets = e->bits = e->bit_errors = 0;
    return result(e, OK);
}

int radiotestPause(uint32_t h) { ENGINE(h); e->mode = IDLE; return result(e, OK); }
int radiotestDeepSleep(uint32_t h) { ENGINE(h); e->mode = DEEP_SLEEP; return result(e, OK); }
int radiotestRadioStatus(uint32_t h) { ENGINE(h); return result(e, OK); }
int radiotestRadioStatusArray(uint32_t h) { ENGINE(h); return result(e, OK); }

int radiotestTxstart(uint32_t h, uint16_t freq, uint16_t int_pa, uint16_t ext_pa, int16_t mod_freq)
{
    ENGINE(h);
    e->int_pa = int_pa; e->ext_pa = ext_pa; e->mod_freq = mod_freq;
    return start(e, TX, freq);
}

/* A country code picks the middle of its band: 0 is the full 79-channel band. */
static uint16_t country_freq(uint16_t country) { return country == 0 ? 2441 : 2454; }

static int txdata(uint32_t h, uint16_t freq, uint16_t int_pa, uint16_t ext_pa)
{
    ENGINE(h);
    e->int_pa = int_pa; e->ext_pa = ext_pa;
    return start(e, TX, freq);
}
int radiotestTxdata1(uint32_t h, uint16_t f, uint16_t i, uint16_t x) { return txdata(h, f, i, x); }
int radiotestTxdata2(uint32_t h, uint16_t c, uint16_t i, uint16_t x) { return txdata(h, country_freq(c), i, x); }
int radiotestTxdata3(uint32_t h, uint16_t f, uint16_t i, uint16_t x) { return txdata(h, f, i, x); }
int radiotestTxdata4(uint32_t h, uint16_t f, uint16_t i, uint16_t x) { return txdata(h, f, i, x); }

int radiotestLoopback(uint32_t h, uint16_t freq, uint16_t int_pa, uint16_t ext_pa)
{
    ENGINE(h);
    e->int_pa = int_pa; e->ext_pa = ext_pa;
    return start(e, LOOPBACK, freq);
}

static int rx(uint32_t h, enum mode mode, uint16_t freq, uint8_t hi_side, uint16_t atten)
{
    ENGINE(h);
    e->hi_side = hi_side;
    e->atten = atten;
    return start(e, mode, freq);
}

int radiotestRxstart1(uint32_t h, uint16_t f, uint8_t hs, uint16_t a) { return rx(h, RX, f, hs, a); }
int radiotestRxstart2(uint32_t h, uint16_t f, uint8_t hs, uint16_t a, uint16_t samples) { return rx(h, RX, f, hs, a); }
int radiotestRxdata1(uint32_t h, uint16_t f, uint8_t hs, uint16_t a) { return rx(h, RX, f, hs, a); }
int radiotestRxdata2(uint32_t h, uint16_t c, uint8_t hs, uint16_t a) { return rx(h, RX, country_freq(c), hs, a); }

int radiotestBer1(uint32_t h, uint16_t f, uint8_t hs, uint16_t a, uint32_t samples)
{
    int r = rx(h, BER, f, hs, a);
    if (r == OK)
        get(h)->ber_samples = samples;
    return r;
}

int radiotestBer2(uint32_t h, uint16_t c, uint8_t hs, uint16_t a, uint32_t samples)
{
    return radiotestBer1(h, country_freq(c), hs, a, samples);
}

int radiotestBerLoopback(uint32_t h, uint16_t f, uint16_t int_pa, uint16_t ext_pa, uint32_t samples)
{
    ENGINE(h);
    e->int_pa = int_pa; e->ext_pa = ext_pa; e->ber_samples = samples;
    return start(e, BER, f);
}

/* The signal seen: stronger with less attenuation, weaker away from the band centre. */
static int rssi(engine_t *e)
{
    int r = 200 - 6 * (e->atten & 0xF) - abs((int)e->lo_freq - 2441) / 4 - (e->hi_side ? 3 : 0);
    return r < 0 ? 0 : r;
}

/* Errors per 10000 bits grow with the attenuation and with the packet size. */
static uint32_t errors_per_10k(engine_t *e)
{
    return (uint32_t)(e->atten & 0xF) * 3 + e->pkt_size / 27;
}

int hqGetRadioStatus(uint32_t h, uint16_t *status, int timeout)
{
    ENGINE(h);
    if (e->transport == SPI)
        return result(e, UNSUPPORTED);
    status[0] = e->int_pa;
    status[1] = e->ext_pa;
    status[2] = (uint16_t)(15 - (e->atten & 0xF));
    status[3] = e->atten;
    status[4] = e->lo_level;
    status[5] = e->iq_trim;
    status[6] = (uint16_t)(40 + e->iq_trim % 10);
    return result(e, OK);
}

int hqGetRadioStatusArray(uint32_t h, uint16_t *status, int timeout)
{
    ENGINE(h);
    if (e->transport == SPI)
        return result(e, UNSUPPORTED);
    status[0] = e->int_pa;
    status[1] = e->ext_pa;
    status[2] = (uint16_t)(15 - (e->atten & 0xF));
    status[3] = e->lo_level;
    status[4] = e->iq_trim;
    status[5] = (uint16_t)(40 + e->iq_trim % 10);
    status[6] = e->atten;
    status[7] = (uint16_t)(e->lo_level * 8);
    status[8] = (uint16_t)(e->ftrim - 32);
    status[9] = (uint16_t)abs((int)e->lo_freq - 2441);
    return result(e, OK);
}

/* Packets received in one report interval: one every TX/RX interval. */
int hqGetRxdata(uint32_t h, int timeout, uint16_t *data)
{
    ENGINE(h);
    uint32_t n, bad;
    if (e->mode != RX)
        return result(e, FAIL);
    n = e->report_s * 1000000u / e->txrx_us;
    bad = n * errors_per_10k(e) / 1000;
    e->packets += n;
    data[0] = (uint16_t)n;
    data[1] = (uint16_t)(n - bad);
    data[2] = (uint16_t)(n - bad / 2);
    data[3] = (uint16_t)rssi(e);
    data[4] = (uint16_t)(rssi(e) - e->hi_side);
    return result(e, OK);
}

/* One sample of the bit error counters, accumulated since the test started. */
int hqGetBer(uint32_t h, int timeout, uint32_t *data)
{
    ENGINE(h);
    uint32_t bits = e->ber_samples, errors = bits / 10000 * errors_per_10k(e), bits_per_packet = e->pkt_size * 8u;
    uint32_t packets = bits / bits_per_packet;
    if (e->mode != BER)
        return result(e, FAIL);
    e->bits += bits;
    e->bit_errors += errors;
    e->packets += packets;
    data[0] = e->bits;
    data[1] = e->bit_errors;
    data[2] = e->bit_errors / 4;
    data[3] = e->packets;
    data[4] = e->packets + e->packets / 100;
    data[5] = e->packets / 1000;
    data[6] = e->bit_errors / bits_per_packet;
    data[7] = e->bit_errors / bits_per_packet / 2;
    data[8] = 0;
    return result(e, OK);
}

int hqGetRssi(uint32_t h, int timeout, uint16_t samples, uint16_t *data)
{
    ENGINE(h);
    int i;
    if (e->mode != RX)
        return result(e, FAIL);
    for (i = 0; i < samples; i++)
        data[i] = (uint16_t)(rssi(e) - i % 3);
    return result(e, OK);
}

/* ---- audio ---- */

static int audio(uint32_t h, int supported)
{
    ENGINE(h);
    if (!supported)
        return result(e, UNSUPPORTED);
    e->mode = AUDIO;
    return result(e, OK);
}
int radiotestPcmLb(uint32_t h, uint16_t mode) { return audio(h, mode <= 3); }
int radiotestPcmExtLb(uint32_t h, uint16_t mode) { return audio(h, mode <= 3); }
int radiotestPcmLbIf(uint32_t h, uint16_t mode, uint16_t iface) { return audio(h, iface <= 3); }
int radiotestPcmExtLbIf(uint32_t h, uint16_t mode, uint16_t iface) { return audio(h, iface <= 3); }
int radiotestStereoCodecLB(uint32_t h, uint16_t rate, uint16_t route) { return audio(h, rate >= 8000 && route <= 3); }
int radiotestPcmTone(uint32_t h, uint16_t freq, uint16_t ampl, int16_t dc) { return audio(h, freq <= 5 && ampl <= 8); }
int radiotestPcmToneIf(uint32_t h, uint16_t freq, uint16_t ampl, int16_t dc, uint16_t iface) { return audio(h, freq <= 5 && ampl <= 8 && iface <= 3); }
int radiotestPcmToneStereo(uint32_t h, uint16_t freq, uint16_t ampl, int16_t dc, uint16_t channel) { return audio(h, freq <= 5 && ampl <= 8 && channel <= 2); }
int radiotestPcmTimingIn(uint32_t h, uint16_t pio, uint16_t mode) { return audio(h, pio <= 7 && mode <= 1); }
int radiotestCtsRtsLb(uint32_t h) { return audio(h, 1); }

/* Only the BC7 knows the interface form; the BC5 answers "not supported". */
int radiotestPcmTimingInIf(uint32_t h, uint16_t pio, uint16_t mode, uint16_t iface)
{
    ENGINE(h);
    if (strcmp(e->name, "BC5") == 0)
        return result(e, UNSUPPORTED);
    if (pio > 7 || mode > 1 || iface > 3)
        return result(e, FAIL);
    e->mode = AUDIO;
    return result(e, OK);
}

int radiotestSettle(uint32_t h, uint16_t first, uint16_t last)
{
    ENGINE(h);
    return result(e, first <= last && last <= 78 ? OK : FAIL);
}

/* ---- Bluetooth low energy: packets are counted at one every 625 us while RX runs ---- */

static double ms_since(struct timespec *t)
{
    struct timespec now;
    clock_gettime(CLOCK_MONOTONIC, &now);
    return (now.tv_sec - t->tv_sec) * 1e3 + (now.tv_nsec - t->tv_nsec) / 1e6;
}

static uint16_t ble_packets;

int radiotestBle(uint32_t h, uint16_t command, uint8_t channel, uint8_t length, uint8_t payload)
{
    ENGINE(h);
    if (command == 0) {
        if (e->ble_cmd == 1)
            ble_packets = (uint16_t)(ms_since(&e->ble_start) / 0.625);
        e->ble_cmd = 0;
        return result(e, OK);
    }
    if (command > 2 || channel > 39 || (command == 2 && (length > 37 || payload > 7)))
        return result(e, FAIL);
    e->ble_cmd = command;
    e->ble_channel = channel;
    clock_gettime(CLOCK_MONOTONIC, &e->ble_start);
    return result(e, OK);
}

int hqGetBleRxPktCount(uint32_t h, int timeout, uint16_t *count)
{
    ENGINE(h);
    if (e->transport == SPI)
        return result(e, UNSUPPORTED);
    *count = ble_packets;
    return result(e, OK);
}

/* ---- frequency trim ---- */

/* The reference end point measures the signal at the frequency given (BC04 only). */
int refEpGetRssiDbm(uint32_t h, uint16_t freq, double ref, double *rssi_dbm)
{
    ENGINE(h);
    if (!bc04(e))
        return result(e, UNSUPPORTED);
    *rssi_dbm = -ref - abs((int)freq - 2441) / 4.0;
    return result(e, OK);
}

/* The crystal's error in ppm follows the trim (about 0.5 ppm a step from 32) and the offset key. */
int get_freq_offset(uint32_t h, double *ppm, int samples)
{
    ENGINE(h);
    uint16_t *offset = ps_key(e, PSKEY_ANA_FTRIM_OFFSET);
    if (e->mode != RX)
        return result(e, FAIL);
    *ppm = ((int)e->ftrim - 32) * 0.5 - (offset ? (int16_t)*offset / 16.0 : 0);
    return result(e, OK);
}

/* HYDRA only: the MIB value is the trim as a signed step from the centre 0x20. */
int teMcSetXtalFreqTrim(uint32_t h, uint16_t trim, int16_t *mib)
{
    ENGINE(h);
    if (e->family != 4)
        return result(e, UNSUPPORTED);
    if (trim > 0xFF)
        return result(e, FAIL);
    e->ftrim = trim;
    *mib = (int16_t)(trim - 0x20);
    return result(e, OK);
}
