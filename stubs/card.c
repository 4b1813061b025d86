/* Stand-in (not the real driver or card): a plain simulated card that answers the calls src/
   declares. Built as is, it plays USB5621A_64.DLL; built with -DETHERNET, the Ethernet card of
   USB5621AE_64.DLL and USB5621AE.dll. Settings: USB5621A_DEV_COUNT, <CARD>_AI_INPUT and
   USB5621AE_ADDR (see README.md). */
#include "stub.h"
#include <fcntl.h>
#include <math.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/statvfs.h>
#include <unistd.h>

#ifdef ETHERNET
#define PREFIX USB5621AE_
#define CARD_NAME "USB5621AE"
#define MAX_CARDS 1
typedef double ao_rate_t;
#else
#define PREFIX USB5621A_
#define CARD_NAME "USB5621A"
#define MAX_CARDS 8
typedef float ao_rate_t;
#endif
#define CAT2(a, b) a##b
#define CAT(a, b) CAT2(a, b)
#define F(name) CAT(PREFIX, name)
#define INVALID ((void *)(intptr_t)-1)
#define CARD(h) card_t *c = card(h); if (!c) return 0
/* Polls cond every millisecond; returns 0 from the caller when timeout seconds pass without it. */
#define WAIT_FOR(cond, timeout) \
    for (double end_ = stub_now() + (timeout); !(cond); stub_sleep(0.001)) if (stub_now() >= end_) return 0

#define AI_CHANNELS 16
#define AO_CHANNELS 2
#define CTR_CLOCK 1e6                  /* Counter clock, Hz. */
static const double aiRate[3] = { 250000, 1, 8e6 }, aoRate[3] = { 500000, 1, 8e6 }; /* max, min, base */
static const double aiRanges[][2] = { { 10, -10 }, { 5, -5 }, { 2.5, -2.5 }, { 10, 0 }, { 5, 0 } };
static const double aoRanges[][2] = { { 5, 0 }, { 10, 0 }, { 10.8, 0 }, { 5, -5 }, { 10, -10 }, { 10.8, -10.8 } };
static const double gains[] = { 1, 2, 4, 8 };

/* Structures, field by field as src/ declares them. */
typedef struct { uint32_t nChannel, nSampleGain, nRefGround, nReserved[3]; } ai_ch_t;
typedef struct {
    uint32_t nSampChanCount;
    ai_ch_t ch[AI_CHANNELS];
    uint32_t nChanScanMode, nGroupLoops, nGroupInterval, nSampleSignal, nSampleRange, nSampleMode, nSampsPerChan;
    double fSampleRate;
    uint32_t nClockSource, bClockOutput, nReserved0, nReserved1, bDTriggerEn, nDTriggerDir, bATriggerEn, nATriggerDir;
    double fTriggerLevel;
    uint32_t nTriggerSens, nDelaySamps, nReserved2[5];
} ai_param_t;
typedef struct { uint32_t bChannelEn, nSampleRange, nReserved[4]; } ao_ch_t;
typedef struct {
    ao_ch_t ch[AO_CHANNELS];
    uint32_t nSampleMode, nSampsPerChan;
    ao_rate_t fSampleRate;
    uint32_t nClockSource, bClockOutput, bRegenModeEn, nReserved0, bDTriggerEn, nDTriggerDir, bATriggerEn, nATriggerDir;
    double fTriggerLevel;
    uint32_t nTriggerSens, nDelaySamps, nReserved1[5];
} ao_param_t;
typedef struct {                       /* The leading fields of both MAIN_INFO structures. */
    uint32_t nChannelCount, nSampRangeCount, nSampGainCount, nCouplingCount, nImpedanceCount,
        nDepthOfMemory, nSampResolution, nSampCodeCount, nTrigLvlResolution, nTrigLvlCodeCount;
} main_info_t;
typedef struct { double fMaxRate, fMinRate, fTimerBase; uint32_t nDivideMode, nRateType, nReserved[2]; } rate_info_t;
typedef struct {                       /* The leading fields of both STATUS structures. */
    uint32_t bTaskDone, bTriggered, nTaskState, nAvailSampsPerChan, nMaxAvailSampsPerChan, nBufSampsPerChan;
    int64_t nSampsPerChanAcquired;
    uint32_t nHardFlowCnt, nSoftFlowCnt, nInitTaskCnt, nReleaseTaskCnt, nStartTaskCnt, nStopTaskCnt;
} status_t;
typedef struct { uint32_t nSampleGain, nReserved0; double fAmpFactor; char strDesc[16]; uint32_t nReserved[4]; } gain_info_t;
typedef struct {
    uint32_t nSampleRange, nReserved0;
    double fMaxVolt, fMinVolt, fAmplitude, fHalfOfAmp, fCodeWidth, fOffsetVolt, fOffsetCode;
    char strDesc[16];
    uint32_t nPolarity, nCodeCount;
    int32_t nMaxCode, nMinCode;
    uint32_t nReserved[4];
} range_info_t;
typedef struct { uint32_t nGateMode, nInitValue, nReserved[4]; } ctr_param_t;

/* A timed task: samples per channel come at rate from the start, or from the soft trigger. */
typedef struct {
    int init, running, triggered, trigEn;
    uint32_t mode, perChan;
    double rate, t0;
    uint64_t frozen, used;             /* Count kept at stop; samples per channel read. */
    void *event;
    pthread_t thread;
    volatile int quit;
    uint32_t initCnt, releaseCnt, startCnt, stopCnt;
} task_t;

typedef struct {
    int open;
    uint32_t physIdx, userPID, dio[2];
    ai_param_t ai, aiSaved;
    ao_param_t ao, aoSaved;
    int aiHasSaved, aoHasSaved;
    task_t aiTask, aoTask;
    double input[AI_CHANNELS];
    uint16_t *aoBuf, aoOut[AO_CHANNELS];
    uint32_t aoRange[AO_CHANNELS], aoEn[AO_CHANNELS], aoEnCount;
    uint64_t aoWritten;
    int ctrInit, ctrRunning;
    uint32_t ctrValue;
    double ctrT0;
    int calEnabled;
    uint32_t calOffset[AO_CHANNELS], calGain[AO_CHANNELS];
    uint8_t calOffsetData[AO_CHANNELS][6], calGainData[AO_CHANNELS][6];
} card_t;

static card_t cards[MAX_CARDS];
static uint32_t cardCount;

static void setup(void)
{
    static int done;
    if (done) return;
    done = 1;
    cardCount = 1;
#ifndef ETHERNET
    const char *count = getenv("USB5621A_DEV_COUNT");
    if (count) cardCount = (uint32_t)atoi(count) < MAX_CARDS ? (uint32_t)atoi(count) : MAX_CARDS;
#endif
    for (uint32_t i = 0; i < MAX_CARDS; i++) {
        cards[i].physIdx = i;
        cards[i].aoRange[0] = cards[i].aoRange[1] = 4;      /* -10 V to 10 V, at 0 V */
        cards[i].aoOut[0] = cards[i].aoOut[1] = 0x8000;
    }
}

static card_t *card(void *h)
{
    for (int i = 0; i < MAX_CARDS; i++)
        if (h == &cards[i] && cards[i].open) return &cards[i];
    return NULL;
}

static void *open_card(card_t *c)
{
    c->open = 1;
    return c;
}

/* Offset binary: code 0 at the range's minimum, out-of-range volts clip to the end codes. */
static uint16_t volt_to_code(double volt, double minVolt, double codeWidth)
{
    double code = floor((volt - minVolt) / codeWidth + 0.5);
    return code < 0 ? 0 : code > 0xFFFF ? 0xFFFF : (uint16_t)code;
}

static double code_to_volt(uint16_t code, double minVolt, double codeWidth) { return minVolt + code * codeWidth; }

static double width(const double *range) { return (range[0] - range[1]) / 0x10000; }

/* ---- timed tasks ---- */

static uint64_t task_count(task_t *t)
{
    if (!t->running || !t->triggered || t->mode < 2) return t->frozen;
    uint64_t n = (uint64_t)((stub_now() - t->t0) * t->rate);
    return t->mode == 2 && n > t->perChan ? t->perChan : n;
}

static int task_done(task_t *t) { return t->init && t->mode == 2 && task_count(t) >= t->perChan; }

/* Sets the event when a finite task is done, or each time perChan more samples are there. */
static void *ticker(void *arg)
{
    task_t *t = arg;
    uint64_t next = t->perChan, n;
    while (!t->quit) {
        if ((n = task_count(t)) >= next) {
            stub_event_set(t->event);
            if (t->mode == 2) break;
            next = (n / t->perChan + 1) * t->perChan;
        }
        stub_sleep(0.001);
    }
    return NULL;
}

static BOOL task_init(task_t *t, uint32_t mode, uint32_t perChan, double rate, int trigEn, void *event)
{
    if (t->running) return 0;
    t->init = 1;
    t->mode = mode;
    t->perChan = perChan;
    t->rate = rate;
    t->trigEn = trigEn;
    t->event = event;
    t->frozen = t->used = 0;
    t->triggered = 0;
    t->initCnt++;
    return 1;
}

static BOOL task_start(task_t *t)
{
    if (!t->init || t->running) return 0;
    t->running = 1;
    t->frozen = t->used = 0;
    t->triggered = !t->trigEn;
    t->t0 = stub_now();
    t->quit = 0;
    t->startCnt++;
    if (t->mode >= 2 && t->event) pthread_create(&t->thread, NULL, ticker, t);
    return 1;
}

static BOOL task_trigger(task_t *t)
{
    if (!t->running) return 0;
    if (!t->triggered) t->t0 = stub_now();
    t->triggered = 1;
    return 1;
}

static BOOL task_stop(task_t *t)
{
    if (!t->running) return 0;
    t->frozen = task_count(t);
    t->running = 0;
    t->quit = 1;
    if (t->mode >= 2 && t->event) pthread_join(t->thread, NULL);
    t->stopCnt++;
    return 1;
}

static BOOL task_release(task_t *t)
{
    if (!t->init) return 0;
    task_stop(t);
    t->init = 0;
    t->releaseCnt++;
    return 1;
}

static BOOL task_wait(task_t *t, double timeout)
{
    WAIT_FOR(task_done(t), timeout);
    return 1;
}

static void fill_status(task_t *t, status_t *s, uint64_t avail)
{
    memset(s, 0, sizeof *s);
    s->bTaskDone = task_done(t);
    s->bTriggered = t->triggered;
    s->nTaskState = t->running ? 2 : t->init;
    s->nAvailSampsPerChan = (uint32_t)avail;
    s->nSampsPerChanAcquired = (int64_t)task_count(t);
    s->nInitTaskCnt = t->initCnt;
    s->nReleaseTaskCnt = t->releaseCnt;
    s->nStartTaskCnt = t->startCnt;
    s->nStopTaskCnt = t->stopCnt;
}

static void fill_range(range_info_t *p, uint32_t code, const double *range)
{
    memset(p, 0, sizeof *p);
    p->nSampleRange = code;
    p->fMaxVolt = range[0];
    p->fMinVolt = p->fOffsetVolt = range[1];
    p->fAmplitude = range[0] - range[1];
    p->fHalfOfAmp = p->fAmplitude / 2;
    p->fCodeWidth = width(range);
    snprintf(p->strDesc, sizeof p->strDesc, "%gV~%gV", range[1], range[0]);
    p->nPolarity = range[1] >= 0;
    p->nCodeCount = 0x10000;
    p->nMaxCode = 0xFFFF;
}

static void fill_main_info(main_info_t *p, uint32_t channels, uint32_t ranges, uint32_t gainCount, uint32_t depth)
{
    *p = (main_info_t){ channels, ranges, gainCount, 0, 0, depth, 16, 0x10000, 16, 0x10000 };
}

static void fill_rate_info(rate_info_t *p, const double *rate)
{
    memset(p, 0, sizeof *p);
    p->fMaxRate = rate[0];
    p->fMinRate = rate[1];
    p->fTimerBase = rate[2];
}

/* ---- device ---- */

#ifdef ETHERNET
typedef struct { char ip[16], mask[16], gateway[16], mac[21]; } net_info_t;
static net_info_t net = { "", "255.0.0.0", "127.0.0.1", "00-0E-56-21-AE-01" };

static void *create(const char *ip)
{
    setup();
    if (!net.ip[0]) snprintf(net.ip, sizeof net.ip, "%s", getenv("USB5621AE_ADDR") ? getenv("USB5621AE_ADDR") : "127.0.0.1");
    return ip && !strcmp(ip, net.ip) ? open_card(&cards[0]) : INVALID;
}

void *USB5621AE_DEV_CreateA(const char *ip, int sendTimeout, int recvTimeout) { return create(ip); }
/* The W calls take their text in UTF-16 units; the address and MAC text is ASCII. */
void *USB5621AE_DEV_CreateW(const uint16_t *ip, int sendTimeout, int recvTimeout)
{
    char a[64] = "";
    for (size_t i = 0; ip && i < sizeof a - 1 && ip[i]; i++) a[i] = (char)ip[i];
    return create(ip ? a : NULL);
}

static BOOL net_cfg(void *h, net_info_t *to, const net_info_t *from)
{
    CARD(h);
    if (!to || !from) return 0;
    *to = *from;
    to->ip[15] = to->mask[15] = to->gateway[15] = to->mac[20] = 0;
    return 1;
}

BOOL USB5621AE_GetNetCfgA(void *h, net_info_t *p) { return net_cfg(h, p, &net); }
BOOL USB5621AE_SetNetCfgA(void *h, net_info_t *p) { return net_cfg(h, &net, p); }

/* DEVICE_NET_INFO_W: net_info_t's fields, a UTF-16 unit a character. */
BOOL USB5621AE_GetNetCfgW(void *h, uint16_t *p)
{
    net_info_t a;
    if (!p || !net_cfg(h, &a, &net)) return 0;
    for (size_t i = 0; i < sizeof a; i++) p[i] = (unsigned char)((char *)&a)[i];
    return 1;
}

BOOL USB5621AE_SetNetCfgW(void *h, uint16_t *p)
{
    net_info_t a;
    if (!p) return 0;
    for (size_t i = 0; i < sizeof a; i++) ((char *)&a)[i] = (char)p[i];
    return net_cfg(h, &net, &a);
}
#else
void *USB5621A_DEV_Create(uint32_t index, BOOL usePhysIdx)
{
    setup();
    for (uint32_t i = 0; i < cardCount; i++)
        if (usePhysIdx ? cards[i].physIdx == index : i == index) return open_card(&cards[i]);
    return INVALID;
}

uint32_t USB5621A_DEV_GetCount(void)
{
    setup();
    return cardCount;
}

BOOL USB5621A_DEV_GetCurrentIdx(void *h, uint32_t *lgcIdx, uint32_t *physIdx)
{
    CARD(h);
    *lgcIdx = (uint32_t)(c - cards);
    *physIdx = c->physIdx;
    return 1;
}

BOOL USB5621A_DEV_GetSpeed(void *h, uint32_t *speed)
{
    CARD(h);
    *speed = 480;                      /* Mbit/s, high speed */
    return 1;
}
#endif

BOOL F(AI_ReleaseTask)(void *h);
BOOL F(AO_ReleaseTask)(void *h);
BOOL F(CTR_ReleaseTask)(void *h, uint32_t channel);

BOOL F(DEV_Release)(void *h)
{
    CARD(h);
    F(AI_ReleaseTask)(h);
    F(AO_ReleaseTask)(h);
    F(CTR_ReleaseTask)(h, 0);
    c->open = 0;
    return 1;
}

/* ---- analog input ---- */

static void ai_defaults(ai_param_t *p)
{
    memset(p, 0, sizeof *p);
    p->nSampChanCount = 1;
    for (uint32_t i = 0; i < AI_CHANNELS; i++) p->ch[i].nChannel = i;
    p->nGroupLoops = 1;
    p->nSampleMode = 3;
    p->nSampsPerChan = 1024;
    p->fSampleRate = 10000;
}

static int ai_valid(const ai_param_t *p)
{
    if (p->nSampChanCount < 1 || p->nSampChanCount > AI_CHANNELS) return 0;
    for (uint32_t i = 0; i < p->nSampChanCount; i++) {
        const ai_ch_t *ch = &p->ch[i];
        if (ch->nChannel >= AI_CHANNELS || ch->nSampleGain > 3 || ch->nRefGround > 2
            || ch->nReserved[0] || ch->nReserved[1] || ch->nReserved[2]) return 0;
    }
    const double *range = aiRanges[p->nSampleRange < 5 ? p->nSampleRange : 0];
    return p->nChanScanMode < 2 && p->nGroupLoops >= 1 && p->nGroupLoops <= 0x7FFFFFFF
        && p->nSampleSignal < 4 && p->nSampleRange < 5
        && (p->nSampleMode == 0 || p->nSampleMode == 2 || p->nSampleMode == 3)
        && p->nSampsPerChan >= 1 && p->nSampsPerChan <= 0x7FFFFFFF
        && p->fSampleRate >= aiRate[1] && p->fSampleRate <= aiRate[0]
        && p->nClockSource < 2 && p->bClockOutput < 2 && !p->nReserved0 && !p->nReserved1
        && p->bDTriggerEn < 2 && p->nDTriggerDir < 3 && p->bATriggerEn < 2 && p->nATriggerDir < 3
        && p->fTriggerLevel >= range[1] && p->fTriggerLevel <= range[0]
        && !p->nReserved2[0] && !p->nReserved2[1] && !p->nReserved2[2] && !p->nReserved2[3] && !p->nReserved2[4];
}

/* VerifyParam, ResetParam, SaveParam and LoadParam of the AI or AO task; the saved parameters stay
   in the card across Release and Create. */
#define PARAM_CALLS(KIND, kind) \
    BOOL F(KIND##_VerifyParam)(void *h, kind##_param_t *p) { CARD(h); return p && kind##_valid(p); } \
    BOOL F(KIND##_ResetParam)(void *h, kind##_param_t *p) { CARD(h); kind##_defaults(p); return 1; } \
    BOOL F(KIND##_SaveParam)(void *h, kind##_param_t *p) { CARD(h); c->kind##Saved = *p; c->kind##HasSaved = 1; return 1; } \
    BOOL F(KIND##_LoadParam)(void *h, kind##_param_t *p) \
    { CARD(h); if (c->kind##HasSaved) *p = c->kind##Saved; else kind##_defaults(p); return 1; }

PARAM_CALLS(AI, ai)

BOOL F(AI_InitTask)(void *h, ai_param_t *p, void *event)
{
    CARD(h);
    if (!p || !ai_valid(p) || c->aiTask.running) return 0;
    c->ai = *p;
    memset(c->input, 0, sizeof c->input);
    const char *input = getenv(CARD_NAME "_AI_INPUT");
    for (int i = 0; input && *input && i < AI_CHANNELS; i++) {
        char *end;
        c->input[i] = strtod(input, &end);
        input = *end == ',' ? end + 1 : NULL;
    }
    return task_init(&c->aiTask, p->nSampleMode, p->nSampsPerChan, p->fSampleRate, p->bDTriggerEn || p->bATriggerEn, event);
}

BOOL F(AI_StartTask)(void *h) { CARD(h); return task_start(&c->aiTask); }
BOOL F(AI_SendSoftTrig)(void *h) { CARD(h); return task_trigger(&c->aiTask); }
BOOL F(AI_StopTask)(void *h) { CARD(h); return task_stop(&c->aiTask); }
BOOL F(AI_ReleaseTask)(void *h) { CARD(h); return task_release(&c->aiTask); }
BOOL F(AI_WaitUntilTaskDone)(void *h, double timeout) { CARD(h); return task_wait(&c->aiTask, timeout); }

BOOL F(AI_GetStatus)(void *h, status_t *s)
{
    CARD(h);
    fill_status(&c->aiTask, s, task_count(&c->aiTask) - c->aiTask.used);
    return 1;
}

/* Each sample: the channel's terminal (or reference) volts times its gain, through the converter. */
static uint16_t ai_code(card_t *c, uint32_t slot)
{
    static const double reference[] = { 0, 0, 2.5, 5 };
    const ai_ch_t *ch = &c->ai.ch[slot];
    const double *range = aiRanges[c->ai.nSampleRange];
    double volt = c->ai.nSampleSignal ? reference[c->ai.nSampleSignal] : c->input[ch->nChannel];
    return volt_to_code(volt * gains[ch->nSampleGain], range[1], width(range));
}

static BOOL ai_read(void *h, double *volts, uint16_t *codes, uint32_t n, uint32_t *read, uint32_t *avail, double timeout)
{
    CARD(h);
    task_t *t = &c->aiTask;
    *read = 0;
    if (!t->init || !(volts || codes)) return 0;
    if (t->mode == 0) n = 1;                            /* One fresh sample per channel a read. */
    else {
        WAIT_FOR((*avail = (uint32_t)(task_count(t) - t->used)) >= n, timeout);
        t->used += n;
    }
    const double *range = aiRanges[c->ai.nSampleRange];
    for (uint32_t ch = 0; ch < c->ai.nSampChanCount; ch++) {
        uint16_t code = ai_code(c, ch);
        double volt = code_to_volt(code, range[1], width(range)) / gains[c->ai.ch[ch].nSampleGain];
        for (uint32_t i = 0; i < n; i++) {
            if (volts) volts[i * c->ai.nSampChanCount + ch] = volt;
            if (codes) codes[i * c->ai.nSampChanCount + ch] = code;
        }
    }
    *read = n;
    *avail = t->mode == 0 ? 0 : (uint32_t)(task_count(t) - t->used);
    return 1;
}

BOOL F(AI_ReadAnalog)(void *h, double *volts, uint32_t n, uint32_t *read, uint32_t *avail, double timeout)
{
    return ai_read(h, volts, NULL, n, read, avail, timeout);
}

BOOL F(AI_ReadBinary)(void *h, uint16_t *codes, uint32_t n, uint32_t *read, uint32_t *avail, double timeout)
{
    return ai_read(h, NULL, codes, n, read, avail, timeout);
}

BOOL F(AI_GetMainInfo)(void *h, main_info_t *p)
{
    CARD(h);
    fill_main_info(p, AI_CHANNELS, 5, 4, 2048);
    return 1;
}

BOOL F(AI_GetVoltRangeInfo)(void *h, uint32_t channel, uint32_t range, range_info_t *p)
{
    CARD(h);
    if (channel >= AI_CHANNELS || range >= 5) return 0;
    fill_range(p, range, aiRanges[range]);
    return 1;
}

BOOL F(AI_GetVoltGainInfo)(void *h, uint32_t channel, uint32_t gain, gain_info_t *p)
{
    CARD(h);
    if (channel >= AI_CHANNELS || gain > 3) return 0;
    memset(p, 0, sizeof *p);
    p->nSampleGain = gain;
    p->fAmpFactor = gains[gain];
    snprintf(p->strDesc, sizeof p->strDesc, "%gX", gains[gain]);
    return 1;
}

BOOL F(AI_GetRateInfo)(void *h, rate_info_t *p)
{
    CARD(h);
    fill_rate_info(p, aiRate);
    return 1;
}

/* A NULL gain (IntPtr.Zero) means no gain. */
static double gain_of(const gain_info_t *gain) { return gain ? gain->fAmpFactor : 1; }

BOOL F(AI_ScaleBinToVolt)(range_info_t *range, gain_info_t *gain, double *volts, int16_t *codes, uint32_t n, uint32_t *scaled)
{
    if (!range || !volts || !codes || gain_of(gain) <= 0) return 0;
    for (uint32_t i = 0; i < n; i++)
        volts[i] = code_to_volt((uint16_t)codes[i], range->fMinVolt, range->fCodeWidth) / gain_of(gain);
    *scaled = n;
    return 1;
}

BOOL F(AI_ScaleVoltToBin)(range_info_t *range, gain_info_t *gain, int16_t *codes, double *volts, uint32_t n, uint32_t *scaled)
{
    if (!range || !volts || !codes || gain_of(gain) <= 0) return 0;
    for (uint32_t i = 0; i < n; i++)
        codes[i] = (int16_t)volt_to_code(volts[i] * gain_of(gain), range->fMinVolt, range->fCodeWidth);
    *scaled = n;
    return 1;
}

/* ---- analog output ---- */

static void ao_defaults(ao_param_t *p)
{
    memset(p, 0, sizeof *p);
    p->ch[0].bChannelEn = 1;
    p->ch[0].nSampleRange = p->ch[1].nSampleRange = 4;
    p->nSampsPerChan = 1024;
    p->fSampleRate = 10000;
}

static int ao_valid(const ao_param_t *p)
{
    for (int i = 0; i < AO_CHANNELS; i++) {
        const ao_ch_t *ch = &p->ch[i];
        if (ch->bChannelEn > 1 || (ch->nSampleRange >= 6 && ch->nSampleRange != 0xFFFFFFFF)
            || ch->nReserved[0] || ch->nReserved[1] || ch->nReserved[2] || ch->nReserved[3]) return 0;
    }
    int timed = p->nSampleMode >= 2 && p->nClockSource == 0;
    return (p->ch[0].bChannelEn || p->ch[1].bChannelEn) && p->nSampleMode < 4
        && (p->nSampleMode != 2 || p->nSampsPerChan >= 1)
        && (!timed || (p->fSampleRate >= aoRate[1] && p->fSampleRate <= aoRate[0]))
        && p->nClockSource < 2 && p->bClockOutput < 2 && p->bRegenModeEn < 2 && !p->nReserved0
        && p->bDTriggerEn < 2 && p->nDTriggerDir < 3 && p->bATriggerEn < 2 && p->nATriggerDir < 3
        && !p->nReserved1[0] && !p->nReserved1[1] && !p->nReserved1[2] && !p->nReserved1[3] && !p->nReserved1[4];
}

PARAM_CALLS(AO, ao)

/* What a channel outputs now: in timed modes the written sample due at this time. */
static uint16_t ao_now(card_t *c, int channel)
{
    task_t *t = &c->aoTask;
    uint64_t played = task_count(t);
    if (!c->aoEn[channel] || t->mode < 2 || !played || !c->aoWritten) return c->aoOut[channel];
    uint64_t i = played - 1;
    i = c->ao.bRegenModeEn ? i % c->aoWritten : i < c->aoWritten ? i : c->aoWritten - 1;
    return c->aoBuf[i * c->aoEnCount + (channel && c->aoEn[0])];
}

static void ao_latch(card_t *c)
{
    for (int i = 0; i < AO_CHANNELS; i++) c->aoOut[i] = ao_now(c, i);
}

BOOL F(AO_InitTask)(void *h, ao_param_t *p, void *event)
{
    CARD(h);
    if (!p || !ao_valid(p) || c->aoTask.running) return 0;
    ao_latch(c);
    c->ao = *p;
    c->aoEnCount = 0;
    for (int i = 0; i < AO_CHANNELS; i++) {
        c->aoEn[i] = p->ch[i].bChannelEn;
        c->aoEnCount += c->aoEn[i];
        if (c->aoEn[i] && p->ch[i].nSampleRange != 0xFFFFFFFF) c->aoRange[i] = p->ch[i].nSampleRange;
    }
    c->aoWritten = 0;
    return task_init(&c->aoTask, p->nSampleMode, p->nSampsPerChan, p->fSampleRate, p->bDTriggerEn || p->bATriggerEn, event);
}

BOOL F(AO_StartTask)(void *h) { CARD(h); return task_start(&c->aoTask); }
BOOL F(AO_SendSoftTrig)(void *h) { CARD(h); return task_trigger(&c->aoTask); }
BOOL F(AO_WaitUntilTaskDone)(void *h, double timeout) { CARD(h); return task_wait(&c->aoTask, timeout); }

BOOL F(AO_StopTask)(void *h)
{
    CARD(h);
    ao_latch(c);
    return task_stop(&c->aoTask);
}

BOOL F(AO_ReleaseTask)(void *h)
{
    CARD(h);
    ao_latch(c);
    return task_release(&c->aoTask);
}

/* Samples per channel written and not yet played. */
static uint32_t ao_queued(card_t *c)
{
    uint64_t played = task_count(&c->aoTask);
    return c->aoWritten > played ? (uint32_t)(c->aoWritten - played) : 0;
}

BOOL F(AO_GetStatus)(void *h, status_t *s)
{
    CARD(h);
    fill_status(&c->aoTask, s, ao_queued(c));
    return 1;
}

/* Codes interleaved by enabled channel: one-demand applies the last at once, timed modes queue. */
static BOOL ao_write(void *h, uint16_t *codes, uint32_t n, uint32_t *written, uint32_t *avail, double timeout)
{
    CARD(h);
    if (!c->aoTask.init || !codes) return 0;
    if (c->aoTask.mode < 2) {
        for (int i = 0, k = 0; i < AO_CHANNELS && n; i++)
            if (c->aoEn[i]) c->aoOut[i] = codes[(n - 1) * c->aoEnCount + k++];
    } else {
        uint16_t *buf = realloc(c->aoBuf, (c->aoWritten + n) * c->aoEnCount * sizeof *buf);
        if (!buf) return 0;
        memcpy(buf + c->aoWritten * c->aoEnCount, codes, n * c->aoEnCount * sizeof *buf);
        c->aoBuf = buf;
        c->aoWritten += n;
    }
    *written = n;
    *avail = ao_queued(c);
    return 1;
}

/* Volts interleaved by enabled channel, each turned into the code of its channel's range. */
BOOL F(AO_WriteAnalog)(void *h, double *volts, uint32_t n, uint32_t *written, uint32_t *avail, double timeout)
{
    CARD(h);
    uint32_t count = volts ? n * c->aoEnCount : 0;
    uint16_t *codes = malloc(count * sizeof *codes + 1);
    for (uint32_t i = 0; codes && i < count; i++) {
        const double *range = aoRanges[c->aoRange[i % c->aoEnCount + !c->aoEn[0]]];
        codes[i] = volt_to_code(volts[i], range[1], width(range));
    }
    BOOL ok = volts && codes && ao_write(h, codes, n, written, avail, timeout);
    free(codes);
    return ok;
}

BOOL F(AO_WriteBinary)(void *h, uint16_t *codes, uint32_t n, uint32_t *written, uint32_t *avail, double timeout)
{
    return ao_write(h, codes, n, written, avail, timeout);
}

BOOL F(AO_ReadbackAnalog)(void *h, double *volts)
{
    CARD(h);
    for (int i = 0; i < AO_CHANNELS; i++) {
        const double *range = aoRanges[c->aoRange[i]];
        volts[i] = code_to_volt(ao_now(c, i), range[1], width(range));
    }
    return 1;
}

BOOL F(AO_ReadbackBinary)(void *h, uint16_t *codes)
{
    CARD(h);
    for (int i = 0; i < AO_CHANNELS; i++) codes[i] = ao_now(c, i);
    return 1;
}

BOOL F(AO_GetMainInfo)(void *h, main_info_t *p)
{
    CARD(h);
    fill_main_info(p, AO_CHANNELS, 6, 0, 1024);
    return 1;
}

BOOL F(AO_GetVoltRangeInfo)(void *h, uint32_t channel, uint32_t range, range_info_t *p)
{
    CARD(h);
    if (channel >= AO_CHANNELS || range >= 6) return 0;
    fill_range(p, range, aoRanges[range]);
    return 1;
}

BOOL F(AO_GetRateInfo)(void *h, rate_info_t *p)
{
    CARD(h);
    fill_rate_info(p, aoRate);
    return 1;
}

BOOL F(AO_ScaleBinToVolt)(range_info_t *range, double *volts, int16_t *codes, uint32_t n, uint32_t *scaled)
{
    return F(AI_ScaleBinToVolt)(range, NULL, volts, codes, n, scaled);
}

BOOL F(AO_ScaleVoltToBin)(range_info_t *range, int16_t *codes, double *volts, uint32_t n, uint32_t *scaled)
{
    return F(AI_ScaleVoltToBin)(range, NULL, codes, volts, n, scaled);
}

/* ---- counter: loaded at InitTask, counts down at CTR_CLOCK while started ---- */

static uint32_t ctr_now(card_t *c)
{
    return c->ctrRunning ? c->ctrValue - (uint32_t)(uint64_t)((stub_now() - c->ctrT0) * CTR_CLOCK) : c->ctrValue;
}

BOOL F(CTR_InitTask)(void *h, uint32_t channel, ctr_param_t *p)
{
    CARD(h);
    if (channel || !p || p->nGateMode > 5 || p->nReserved[0] || p->nReserved[1] || p->nReserved[2] || p->nReserved[3]
        || c->ctrRunning) return 0;
    c->ctrValue = p->nInitValue;
    c->ctrInit = 1;
    return 1;
}

BOOL F(CTR_StartTask)(void *h, uint32_t channel)
{
    CARD(h);
    if (channel || !c->ctrInit || c->ctrRunning) return 0;
    c->ctrT0 = stub_now();
    c->ctrRunning = 1;
    return 1;
}

BOOL F(CTR_ReadCounter)(void *h, uint32_t channel, uint32_t *value)
{
    CARD(h);
    if (channel || !c->ctrInit) return 0;
    *value = ctr_now(c);
    return 1;
}

BOOL F(CTR_StopTask)(void *h, uint32_t channel)
{
    CARD(h);
    if (channel || !c->ctrRunning) return 0;
    c->ctrValue = ctr_now(c);
    c->ctrRunning = 0;
    return 1;
}

BOOL F(CTR_ReleaseTask)(void *h, uint32_t channel)
{
    CARD(h);
    if (channel || !c->ctrInit) return 0;
    c->ctrInit = c->ctrRunning = 0;
    return 1;
}

/* ---- digital I/O: each port's output latch is wired to its input ---- */

BOOL F(DIO_ReadPort)(void *h, uint32_t port, uint32_t *data)
{
    CARD(h);
    if (port > 1) return 0;
    *data = c->dio[port];
    return 1;
}

BOOL F(DIO_WritePort)(void *h, uint32_t port, uint32_t data)
{
    CARD(h);
    if (port > 1) return 0;
    c->dio[port] = data & 0xFF;
    return 1;
}

BOOL F(DIO_ReadLines)(void *h, uint32_t port, uint32_t *lines)
{
    CARD(h);
    if (port > 1 || !lines) return 0;
    for (int i = 0; i < 8; i++) lines[i] = c->dio[port] >> i & 1;
    return 1;
}

BOOL F(DIO_WriteLines)(void *h, uint32_t port, uint32_t *lines)
{
    CARD(h);
    if (port > 1 || !lines) return 0;
    c->dio[port] = 0;
    for (int i = 0; i < 8; i++) c->dio[port] |= (lines[i] != 0) << i;
    return 1;
}

BOOL F(DIO_ReadLine)(void *h, uint32_t port, uint32_t line, uint32_t *data)
{
    CARD(h);
    if (port > 1 || line > 7) return 0;
    *data = c->dio[port] >> line & 1;
    return 1;
}

BOOL F(DIO_WriteLine)(void *h, uint32_t port, uint32_t line, uint32_t data)
{
    CARD(h);
    if (port > 1 || line > 7) return 0;
    c->dio[port] = data ? c->dio[port] | 1u << line : c->dio[port] & ~(1u << line);
    return 1;
}

/* ---- calibration ---- */

#ifdef ETHERNET
BOOL USB5621AE_AI_SelfCal(void *h)
{
    CARD(h);
    return !c->aiTask.running && !c->aoTask.running;
}
#endif

BOOL F(AO_EnableCal)(void *h, BOOL enable)
{
    CARD(h);
    c->calEnabled = enable != 0;
    return 1;
}

BOOL F(AO_SetCalOffset)(void *h, uint32_t channel, uint32_t offset)
{
    CARD(h);
    if (channel >= AO_CHANNELS) return 0;
    c->calOffset[channel] = offset;
    return 1;
}

BOOL F(AO_SetCalGain)(void *h, uint32_t channel, uint32_t gain)
{
    CARD(h);
    if (channel >= AO_CHANNELS) return 0;
    c->calGain[channel] = gain;
    return 1;
}

static BOOL cal_data(void *h, uint32_t channel, uint8_t *offset, uint8_t *gain, uint32_t count, int write)
{
    CARD(h);
    if (channel >= AO_CHANNELS || count > 6 || !offset || !gain) return 0;
    memcpy(write ? c->calOffsetData[channel] : offset, write ? offset : c->calOffsetData[channel], count);
    memcpy(write ? c->calGainData[channel] : gain, write ? gain : c->calGainData[channel], count);
    return 1;
}

BOOL F(AO_ReadCalData)(void *h, uint32_t channel, uint8_t *offset, uint8_t *gain, uint32_t count)
{
    return cal_data(h, channel, offset, gain, count, 0);
}

BOOL F(AO_WriteCalData)(void *h, uint32_t channel, uint8_t *offset, uint8_t *gain, uint32_t count)
{
    return cal_data(h, channel, offset, gain, count, 1);
}

/* ---- device attributes ---- */

BOOL F(DEV_GetPhysIdx)(void *h, uint32_t *idx) { CARD(h); *idx = c->physIdx; return 1; }
BOOL F(DEV_SetPhysIdx)(void *h, uint32_t idx) { CARD(h); c->physIdx = idx; return 1; }
BOOL F(DEV_GetUserPID)(void *h, uint32_t *pid) { CARD(h); *pid = c->userPID; return 1; }
BOOL F(DEV_SetUserPID)(void *h, uint32_t pid) { CARD(h); c->userPID = pid; return 1; }

BOOL F(DEV_GetVersion)(void *h, uint32_t *dllVer, uint32_t *driverVer, uint32_t *firmwareVer)
{
    CARD(h);
    *dllVer = 0x0100;
    *driverVer = 0x0100;
    *firmwareVer = 0x0100;
    return 1;
}

BOOL F(DEV_GetSerialNum)(void *h, uint32_t *serial)
{
    CARD(h);
    *serial = 0x56210000 + (uint32_t)(c - cards);
    return 1;
}

/* ---- driver files: real files ---- */

static int files[64];                  /* fd + 1 of each open file; a handle points at its slot. */

static int file(void *h)
{
    int *slot = h;
    return slot >= files && slot < files + 64 && *slot ? *slot - 1 : -1;
}

void *F(FILE_Create)(const char *name, int mode)
{
    static const int flags[] = { 0, O_CREAT | O_EXCL, O_CREAT | O_TRUNC, 0, O_CREAT };
    if (!name || mode < 1 || mode > 4) return INVALID;
    for (int i = 0; i < 64; i++)
        if (!files[i]) {
            int fd = open(name, O_RDWR | flags[mode], 0644);
            if (fd < 0) return INVALID;
            files[i] = fd + 1;
            return &files[i];
        }
    return INVALID;
}

uint32_t F(FILE_Read)(void *h, void *buffer, uint32_t size)
{
    ssize_t n = file(h) < 0 || !buffer ? -1 : read(file(h), buffer, size);
    return n < 0 ? 0 : (uint32_t)n;
}

uint32_t F(FILE_Write)(void *h, void *buffer, uint32_t size)
{
    ssize_t n = file(h) < 0 || !buffer ? -1 : write(file(h), buffer, size);
    return n < 0 ? 0 : (uint32_t)n;
}

uint64_t F(FILE_GetLength)(void *h)
{
    struct stat st;
    return file(h) < 0 || fstat(file(h), &st) ? 0 : (uint64_t)st.st_size;
}

BOOL F(FILE_SetOffset)(void *h, int64_t offset, int baseMode)
{
    static const int whence[] = { SEEK_SET, SEEK_CUR, SEEK_END };
    return file(h) >= 0 && baseMode >= 0 && baseMode <= 2 && lseek(file(h), offset, whence[baseMode]) >= 0;
}

uint64_t F(FILE_GetDiskFreeBytes)(const char *path)
{
    struct statvfs st;
    return !path || statvfs(path, &st) ? 0 : (uint64_t)st.f_bavail * st.f_frsize;
}

BOOL F(FILE_Release)(void *h)
{
    if (file(h) < 0) return 0;
    close(file(h));
    *(int *)h = 0;
    return 1;
}

/* ---- helpers ---- */

BOOL F(AUX_kbhit)(void) { return stub_kbhit(); }
signed char F(AUX_getch)(void) { return (signed char)stub_getch(); }

BOOL F(AUX_DelayTime)(uint32_t microseconds)
{
    stub_sleep(microseconds / 1e6);
    return 1;
}

#ifdef ETHERNET
double USB5621AE_AUX_GetCPUTime(int unit, int *retUnit, char *unitText)
#else
double USB5621A_USB5621A_AUX_GetCPUTime(int unit, int *retUnit, char *unitText)
#endif
{
    return stub_cpu_time(unit, retUnit, unitText);
}
