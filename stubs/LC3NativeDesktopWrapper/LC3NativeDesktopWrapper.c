/* Stand-in for the native LumaCAN stack library LC3NativeDesktopWrapper.dll, built as
 * libLC3NativeDesktopWrapper.so for Mono. It has only the functions that 005's LumaCANStackEngine calls
 * for 004's NetworkLayer: requests go out as frames in the program's one frame layout (LumaCanPacket's)
 * through the Transmit_Layer1Msg callback; frames given to RXMsg are joined into messages and handed to
 * the matching callback from the receive processing. */
#include <pthread.h>
#include <stdint.h>
#include <string.h>

enum { SUCCESS = 0, DATA_PROCESSED = 1, NO_DATA_PROCESSED = 2, ERR_DOMAIN = -2 };
enum { ACK = 0, STAT_TIMEOUT = 0x80 };
enum { RETRY_CONTINUE = 0, RETRY_COMPLETE = 1, RETRY_RESET_TIME = 2 };
enum { CMD_FADE = 0x01, CMD_RELINQUISH = 0x04, CMD_STATUS_QUERY = 0x05, CMD_STATUS_REPLY = 0x06,
       CMD_TIME_QUERY = 0x50, CMD_TIME = 0x51, CMD_DATE = 0x53, CMD_NODEID_QUERY = 0x71, CMD_NODEID = 0x72,
       CMD_WRITE = 0x75, CMD_WRITE_REPLY = 0x76, CMD_QUERY = 0x77, CMD_QUERY_REPLY = 0x78, CMD_LOCATE = 0x7B,
       CMD_NETWORK_ACK = 0xFE };
enum { ROUTING_EXPLICIT_BROADCAST = 6, INHERENT_BROADCAST = 5, FLAG_RESPONSE_EXPECTED = 2 };
#define ACK_WAIT 1000   /* ms for network acks */
#define LIFE 4000       /* ms a request's replies are matched to it */

typedef struct { uint8_t Subnet, Node; } Adr;
typedef union {
    struct { uint8_t SourceSubnet, SourceNode, DestinationSubnet, DestinationNode; } D8;
    struct { Adr Source, Destination; } D16;
    uint32_t D32;
} SourceDest;
typedef struct { SourceDest Address; uint32_t returnAckNumber; uint8_t priority, serviceType, priorityOverride, bitvector1; } Common;
typedef struct { SourceDest Address; uint32_t returnAckNumber; uint8_t priority, allowResponse, IsValidMessage, bitvector1; } Control;
typedef struct { uint8_t messageNum, reservedFlags; } Request;
typedef struct { uint8_t messageNum, bitvector1, type, subtype, major, minor, maintenance; } NodeIdResponse;
typedef struct { uint8_t messageNum, bitvector1; uint16_t deviceNumber; } NodeLocate;
typedef struct { uint16_t dimmer; uint8_t targetLevel, currentLevel; } DimmerLevel;
typedef struct { uint8_t bitvector1, priority; uint32_t fade; DimmerLevel *channelListPtr; uint32_t channelListCount; uint8_t isMoreChannel; } ChannelList;
typedef struct { uint8_t bitvector1; DimmerLevel *channelListPtr; uint32_t channelListCount; uint8_t isMoreChannel; } StatusQuery;
typedef struct { uint8_t bitvector1; uint8_t *propertySubPropertiesPtr; uint8_t propertySubPropertyLength; uint8_t *valuePtr; uint8_t valueCount; } PropertyValue;
typedef struct { uint8_t messageNum, bitvector1, hour, minute, second, daylightSavingsActive, daylightSavingsType; } TimeResponse;
typedef struct { uint8_t messageNum, bitvector1, year, month, date, dayOftheWeek, daylightSavingsActive, daylightSavingsType; } DateResponse;
typedef struct { uint32_t acknumber; int32_t status; } UnicastStatus;
typedef struct { uint32_t acknumber; Adr address; int32_t status; uint32_t responses; uint8_t attempts; } MulticastStatus;

typedef void (*Simple)(void);
typedef int32_t (*Callback)(Control *, void *);
/* In the order of Layer5_ExposedCallbackList_typ. */
typedef struct {
    Simple StackLock, StackUnLock, Layer1Lock, Layer1UnLock;
    void (*Transmit_Layer1Msg)(int32_t id, uint8_t *data, uint8_t length);
    int32_t (*Layer1_SetMasks)(uint32_t *mask, uint32_t *match, uint8_t count);
    void *Assert;
    Simple Layer4Signal;
    void (*UnicastStatus)(UnicastStatus *);
    int32_t (*MulticastStatus)(MulticastStatus *);
    void *ChannelFade, *ChannelTimedOff, *ChannelBlinkWarn, *ChannelRelinquish, *ChannelStatusQuery;
    Callback ChannelStatusResponse;
    void *ChannelBlink, *Group[7], *MemoryTransfer[8], *PropertyWrite;
    Callback PropertyWriteAck;
    void *PropertyQuery;
    Callback PropertyPublish;
    void *SubnetQuery, *SubnetPublish;
    Callback NodeIdQuery;
    void *NodeLocate;
    Callback NodeIdResponse;
    void *InputDeviceQuery, *InputDevicePublish, *TimeQuery;
    Callback TimeResponse;
    void *DateQuery;
    Callback DateResponse;
    void *BehaviorQuery, *BehaviorPublish;
} Callbacks;

typedef struct { int32_t id; uint8_t length, data[8]; } Frame;
typedef struct { int32_t id; int length, age; uint8_t data[128]; } Message;
typedef struct {
    uint32_t ack, responses;
    int cmd, node, broadcast, waitingAcks, timer, life, attempts, prefixLength;
    uint8_t prefix[64];
} Pending;

static Callbacks cb;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static uint8_t ownSubnet, ownNode;
static uint32_t lastAck;
static Frame rx[256];
static int rxHead, rxCount;
static Message joining[16], ready[32];
static int readyHead, readyCount;
static Pending pending[32];

static void SetMasks(void)
{
    /* Broadcasts (routing 3-6) and unicasts to this node. */
    uint32_t mask[5] = { 7 << 13, 7 << 13, 7 << 13, 7 << 13, 7 << 13 | 0xFF << 5 };
    uint32_t match[5] = { 3 << 13, 4 << 13, 5 << 13, 6 << 13, (uint32_t)ownNode << 5 };
    cb.Layer1_SetMasks(mask, match, 5);
}

void SetCallbacks(Callbacks list) { cb = list; }

int32_t StackInit(void)
{
    SetMasks();
    return SUCCESS;
}

int32_t ObvavanCAN_Layer3_SetAddress(uint8_t port, uint8_t subnet, uint8_t nodeId, uint8_t *multi, uint8_t count)
{
    ownSubnet = subnet;
    ownNode = nodeId;
    SetMasks();
    return SUCCESS;
}

/* Sends message in frames of 8 bytes (linking counts up to 15 on the last) with a fresh ack number;
 * a property request keeps its address to match the replies, a SERVICE_3 request waits for network acks. */
static int32_t Send(Common *c, int cmd, const uint8_t *message, int length)
{
    static const uint8_t none[8];
    if (!message)
        message = none;
    int broadcast = c->Address.D8.DestinationNode == 255 || cmd == CMD_NODEID, frames = length > 0 ? (length + 7) / 8 : 1, i;
    int flags = (c->serviceType & 0x60) == 0x60 ? FLAG_RESPONSE_EXPECTED : 0;
    pthread_mutex_lock(&lock);
    c->returnAckNumber = ++lastAck;
    int node = broadcast ? ownNode : c->Address.D8.DestinationNode;
    /* A node-ID reply goes out as devices send theirs. */
    int routing = cmd == CMD_NODEID ? INHERENT_BROADCAST : broadcast ? ROUTING_EXPLICIT_BROADCAST : 0;
    if (flags || cmd == CMD_WRITE || cmd == CMD_QUERY) {
        /* A free place, else the oldest request's. */
        int oldest = 0;
        for (i = 0; i < 32 && pending[i].life > 0; i++)
            if (pending[i].life < pending[oldest].life)
                oldest = i;
        if (i == 32)
            i = oldest;
        Pending p = { lastAck, 0, cmd, node, broadcast, flags != 0, ACK_WAIT, LIFE, 1, 0, { 0 } };
        if (cmd == CMD_WRITE || cmd == CMD_QUERY) {
            p.prefixLength = message[0] + 1;
            memcpy(p.prefix, message, p.prefixLength);
        }
        pending[i] = p;
    }
    pthread_mutex_unlock(&lock);
    cb.Layer1Lock();
    for (i = 0; i < frames; i++) {
        int n = length - i * 8 < 8 ? length - i * 8 : 8;
        int link = (16 - frames + i) | (i == 0 ? 16 : 0);
        int32_t id = (c->priority & 3) << 27 | cmd << 19 | flags << 16 | routing << 13 | node << 5 | link;
        cb.Transmit_Layer1Msg(id, (uint8_t *)message + i * 8, (uint8_t)n);
    }
    cb.Layer1UnLock();
    return SUCCESS;
}

int32_t LumaCAN_API_TransmitNodeIdQuery(Common *c, Request *p) { return Send(c, CMD_NODEID_QUERY, 0, 0); }

int32_t LumaCAN_API_TransmitNodeIdResponse(Common *c, NodeIdResponse *p) { return Send(c, CMD_NODEID, &p->messageNum, 7); }

int32_t LumaCAN_API_TransmitNodeLocate(Common *c, NodeLocate *p)
{
    uint8_t m[4] = { p->messageNum, p->bitvector1, p->deviceNumber >> 8, p->deviceNumber & 0xFF };
    return Send(c, CMD_LOCATE, m, 4);
}

/* One message a channel: channel (2 bytes), level, priority and fade time in 4 + 12 bits. */
static int32_t SendLevels(Common *c, int cmd, ChannelList *p)
{
    int32_t r = SUCCESS;
    for (uint32_t i = 0; i < p->channelListCount && r >= 0; i++) {
        DimmerLevel *d = &p->channelListPtr[i];
        uint8_t m[5] = { d->dimmer >> 8, d->dimmer & 0xFF, d->targetLevel, (p->priority & 0xF) << 4 | (p->fade >> 8 & 0xF), p->fade & 0xFF };
        r = Send(c, cmd, m, 5);
    }
    return r;
}

int32_t LumaCAN_API_TransmitChannelFade(Common *c, ChannelList *p) { return SendLevels(c, CMD_FADE, p); }

int32_t LumaCAN_API_TransmitChannelRelinquish(Common *c, ChannelList *p) { return SendLevels(c, CMD_RELINQUISH, p); }

int32_t LumaCAN_API_TransmitChannelStatusQuery(Common *c, StatusQuery *p)
{
    uint8_t m[128];
    uint32_t i;
    if (p->channelListCount > 64)
        return ERR_DOMAIN;
    for (i = 0; i < p->channelListCount; i++) {
        m[2 * i] = p->channelListPtr[i].dimmer >> 8;
        m[2 * i + 1] = p->channelListPtr[i].dimmer & 0xFF;
    }
    return Send(c, CMD_STATUS_QUERY, m, 2 * i);
}

/* [n, property and sub-properties (n bytes), value] */
static int32_t SendProperty(Common *c, int cmd, PropertyValue *p, int withValue)
{
    uint8_t m[128];
    int n = p->propertySubPropertyLength, v = withValue ? p->valueCount : 0;
    if (n == 0 || n > 63 || !p->propertySubPropertiesPtr || 1 + n + v > 128 || (v && !p->valuePtr))
        return ERR_DOMAIN;
    m[0] = n;
    memcpy(m + 1, p->propertySubPropertiesPtr, n);
    if (v)
        memcpy(m + 1 + n, p->valuePtr, v);
    return Send(c, cmd, m, 1 + n + v);
}

int32_t LumaCAN_API_TransmitPropertyQuery(Common *c, PropertyValue *p) { return SendProperty(c, CMD_QUERY, p, 0); }

int32_t LumaCAN_API_TransmitPropertyWriteRequest(Common *c, PropertyValue *p) { return SendProperty(c, CMD_WRITE, p, 1); }

int32_t LumaCAN_API_TransmitTimeQuery(Common *c, Request *p) { return Send(c, CMD_TIME_QUERY, 0, 0); }

int32_t LumaCAN_API_TransmitTimeResponse(Common *c, TimeResponse *p)
{
    uint8_t m[5] = { p->messageNum, (p->daylightSavingsActive & 1) | (p->daylightSavingsType & 1) << 1, p->hour, p->minute, p->second };
    return Send(c, CMD_TIME, m, 5);
}

int32_t LumaCAN_API_TransmitDateResponse(Common *c, DateResponse *p)
{
    uint8_t m[5] = { p->messageNum, (p->daylightSavingsActive & 1) | (p->daylightSavingsType & 1) << 1 | (p->dayOftheWeek & 7) << 4,
                     p->year, p->month, p->date };
    return Send(c, CMD_DATE, m, 5);
}

void RXMsg(int32_t id, uint8_t *data, uint8_t length)
{
    pthread_mutex_lock(&lock);
    if (rxCount < 256 && length <= 8) {
        Frame *f = &rx[(rxHead + rxCount++) % 256];
        f->id = id;
        f->length = length;
        memcpy(f->data, data, length);
    }
    pthread_mutex_unlock(&lock);
}

int32_t ObvavanCAN_Layer2_TXProcess(void) { return NO_DATA_PROCESSED; }

/* Joins one received frame to its message; a whole message goes to layer 4. */
int32_t ObvavanCAN_Layer2_RXProcess(void)
{
    int i, done = 0;
    pthread_mutex_lock(&lock);
    if (rxCount == 0) {
        pthread_mutex_unlock(&lock);
        return NO_DATA_PROCESSED;
    }
    Frame f = rx[rxHead];
    rxHead = (rxHead + 1) % 256;
    rxCount--;
    int key = f.id & ~0x1F;
    for (i = 0; i < 16 && !(joining[i].age > 0 && (joining[i].id & ~0x1F) == key); i++) ;
    if (f.id & 0x10) {
        if (i == 16)
            for (i = 0; i < 16 && joining[i].age > 0; i++) ;
        if (i < 16) {
            joining[i].id = f.id;
            joining[i].length = 0;
            joining[i].age = 1;
        }
    }
    if (i < 16 && joining[i].length + f.length <= 128) {
        memcpy(joining[i].data + joining[i].length, f.data, f.length);
        joining[i].length += f.length;
        if ((f.id & 0xF) == 15) {
            joining[i].age = 0;
            if (readyCount < 32) {
                ready[(readyHead + readyCount++) % 32] = joining[i];
                done = 1;
            }
        }
    }
    pthread_mutex_unlock(&lock);
    if (done)
        cb.Layer4Signal();
    return DATA_PROCESSED;
}

int32_t ObvavanCAN_Layer2_InstanceRxTimeouts(uint32_t elapsed)
{
    pthread_mutex_lock(&lock);
    for (int i = 0; i < 16; i++)
        if (joining[i].age > 0 && (joining[i].age += elapsed) > 1000)
            joining[i].age = 0;
    pthread_mutex_unlock(&lock);
    return SUCCESS;
}

/* The newest request of cmd to node (or broadcast) still matched, with the address given. */
static Pending *Find(int cmd, int node, const uint8_t *prefix, int length, int acks)
{
    Pending *found = 0;
    for (int i = 0; i < 32; i++) {
        Pending *p = &pending[i];
        if (p->life > 0 && p->cmd == cmd && (p->broadcast || p->node == node) && (!acks || p->waitingAcks)
            && (!prefix || (length >= p->prefixLength && memcmp(prefix, p->prefix, p->prefixLength) == 0))
            && (!found || p->ack > found->ack))
            found = p;
    }
    return found;
}

int32_t ObvavanCAN_Layer4_RXProcess(void)
{
    pthread_mutex_lock(&lock);
    if (readyCount == 0) {
        pthread_mutex_unlock(&lock);
        return NO_DATA_PROCESSED;
    }
    Message m = ready[readyHead];
    readyHead = (readyHead + 1) % 32;
    readyCount--;
    int cmd = m.id >> 19 & 0xFF, node = m.id >> 5 & 0xFF, unicast = (m.id >> 13 & 7) < 3;
    Control c = { 0 };
    c.Address.D8.SourceNode = unicast ? 0 : node;
    c.Address.D8.DestinationSubnet = c.Address.D8.DestinationNode = unicast ? node : 255;
    c.priority = m.id >> 27 & 3;
    c.IsValidMessage = 1;
    Pending *p = 0;
    if (cmd == CMD_QUERY_REPLY || cmd == CMD_WRITE_REPLY)
        p = Find(cmd == CMD_QUERY_REPLY ? CMD_QUERY : CMD_WRITE, node, m.data, m.length, 0);
    else if (cmd == CMD_NETWORK_ACK && m.length > 0)
        p = Find(m.data[0], node, 0, 0, 1);
    UnicastStatus us = { 0 };
    MulticastStatus ms = { 0 };
    int broadcast = p && p->broadcast;
    if (p) {
        c.returnAckNumber = p->ack;
        if (cmd == CMD_NETWORK_ACK) {
            us.acknumber = ms.acknumber = p->ack;
            ms.address.Node = node;
            ms.responses = ++p->responses;
            ms.attempts = p->attempts;
            if (!p->broadcast)
                p->waitingAcks = 0;
        }
    }
    pthread_mutex_unlock(&lock);

    uint8_t *d = m.data;
    if (cmd == CMD_NODEID_QUERY) {
        Request r = { 0 };
        cb.NodeIdQuery(&c, &r);
    } else if (cmd == CMD_NODEID && m.length >= 7) {
        NodeIdResponse r = { d[0], d[1], d[2], d[3], d[4], d[5], d[6] };
        cb.NodeIdResponse(&c, &r);
    } else if (cmd == CMD_STATUS_REPLY) {
        DimmerLevel levels[42];
        ChannelList r = { 0, c.priority, 0, levels, 0, 0 };
        for (int i = 0; i + 2 < m.length; i += 3, r.channelListCount++)
            levels[i / 3] = (DimmerLevel){ d[i] << 8 | d[i + 1], d[i + 2], d[i + 2] };
        cb.ChannelStatusResponse(&c, &r);
    } else if (cmd == CMD_TIME && m.length >= 5) {
        TimeResponse r = { d[0], d[1], d[2], d[3], d[4], d[1] & 1, d[1] >> 1 & 1 };
        cb.TimeResponse(&c, &r);
    } else if (cmd == CMD_DATE && m.length >= 5) {
        DateResponse r = { d[0], d[1], d[2], d[3], d[4], d[1] >> 4 & 7, d[1] & 1, d[1] >> 1 & 1 };
        cb.DateResponse(&c, &r);
    } else if ((cmd == CMD_QUERY_REPLY || cmd == CMD_WRITE_REPLY) && m.length > d[0]) {
        PropertyValue r = { 0, d + 1, d[0], d + 1 + d[0], m.length - 1 - d[0] };
        (cmd == CMD_QUERY_REPLY ? cb.PropertyPublish : cb.PropertyWriteAck)(&c, &r);
    } else if (cmd == CMD_NETWORK_ACK && p) {
        if (broadcast) {
            int r = cb.MulticastStatus(&ms);
            pthread_mutex_lock(&lock);
            if (p->ack == ms.acknumber && r == RETRY_COMPLETE)
                p->waitingAcks = 0;
            else if (p->ack == ms.acknumber && r == RETRY_RESET_TIME)
                p->timer = ACK_WAIT;
            pthread_mutex_unlock(&lock);
        } else
            cb.UnicastStatus(&us);
    }
    return DATA_PROCESSED;
}

/* A request whose network acks do not all come in time gets a timeout status: a unicast ends there,
 * a broadcast waits again unless the engine says it is complete (three waits at most). */
int32_t ObvavanCAN_Layer4_Timeouts(uint32_t elapsed)
{
    for (int i = 0; i < 32; i++) {
        pthread_mutex_lock(&lock);
        Pending *p = &pending[i];
        int expired = 0;
        if (p->life > 0) {
            p->life -= elapsed;
            if (p->waitingAcks && (p->timer -= elapsed) <= 0)
                expired = 1;
        }
        UnicastStatus us = { p->ack, STAT_TIMEOUT };
        MulticastStatus ms = { p->ack, { 0, p->node }, STAT_TIMEOUT, p->responses, p->attempts };
        int broadcast = p->broadcast;
        if (expired && !broadcast)
            p->waitingAcks = 0;
        pthread_mutex_unlock(&lock);
        if (!expired)
            continue;
        if (!broadcast) {
            cb.UnicastStatus(&us);
            continue;
        }
        int r = cb.MulticastStatus(&ms);
        pthread_mutex_lock(&lock);
        if (p->ack == ms.acknumber) {
            if (r == RETRY_COMPLETE || p->attempts >= 3)
                p->waitingAcks = 0;
            else {
                p->attempts++;
                p->timer = ACK_WAIT;
            }
        }
        pthread_mutex_unlock(&lock);
    }
    return SUCCESS;
}
