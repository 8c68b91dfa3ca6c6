/*
 * Stand-in for the BA-7N ballot-paper issuing machine and its USB library DLL_Ba7nUsb.
 * Neither the device nor the library exists on these machines; this library takes their place
 * for clsBa7nIf (src/Mirenia/clsBa7nIf.vb), with the exports and frame layouts its Declare
 * statements and Pack:=1 structures imply. The machine's state is kept in memory and every
 * request is answered from it. The callers give no meaning to T_STATUS Status1/Status2, so the
 * stand-in reports there the last mode (ModeSetting, C8) and the last action (Action, C5).
 * A command it does not know, or a frame of the wrong length, is answered with result 0x01.
 *
 * BA7N_STUB_OPEN_FAIL=<code>  (decimal or 0x hex) makes BA7N_Open fail with that code.
 * BA7N_STUB_DEVICE_ERROR=<code> is reported as the device error code (T_STATUS.m_ErrCode).
 *
 * Build: sh build.sh  (gcc -shared -fPIC -o libDLL_Ba7nUsb.so ba7nusb.c)
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define IFERR_ERR_EP1_OPEN    0x11001
#define IFERR_ERR_EP2_OPEN    0x11002
#define IFERR_ERR_EP3_OPEN    0x11003
#define IFERR_ERR_EP1_SEND    0x12001
#define IFERR_ERR_BUSYTIMEOUT 0x13001
#define IFERR_ERR_EP2_RECV    0x14001
#define IFERR_ERR_EP3_RECV    0x14002
#define IFERR_ERR_RSP_UNMATCH 0x15001
#define IFERR_ERR_RSP_SIZE    0x15002

#define RESULT_CMD_ERROR 0x01 /* unknown command or wrong frame length */

#pragma pack(push, 1)
typedef struct { uint8_t cmd, len; } head_t;
typedef struct {                       /* T_STATUS, 64 bytes */
    head_t h; uint8_t status1, status2; uint16_t err_code; uint8_t rsv06[4];
    uint32_t total, male, female; uint8_t rsv16[2];
    uint8_t func[4]; uint8_t rsv1c[2]; uint16_t paper; uint8_t rsv20[32];
} status_t;
typedef struct {                       /* T_SETTING, 64 bytes */
    head_t h; uint8_t func[4]; uint8_t rsv06[2]; uint16_t paper; uint8_t rsv0a[8];
    uint32_t total, male, female; uint8_t rsv1e[34];
} setting_t;
typedef struct {                       /* T_APPINFO, 12 bytes */
    head_t h; uint16_t app_version; uint8_t rsv04[8];
} appinfo_t;
typedef struct { head_t h; uint8_t result; } response_t; /* T_RESPONSE, 3 bytes */
#pragma pack(pop)

_Static_assert(sizeof(status_t) == 64, "T_STATUS");
_Static_assert(sizeof(setting_t) == 64, "T_SETTING");
_Static_assert(sizeof(appinfo_t) == 12, "T_APPINFO");

#define LEN_SERVICEINFO 192
#define SERIAL_OFFSET 20

static struct {
    int open;
    uint8_t mode, action;
    uint8_t func[4];
    uint16_t paper;
    uint32_t total, male, female;
    uint8_t service[LEN_SERVICEINFO];  /* T_SERVICEINFO image as last written */
    uint16_t app_version;
} m = {
    .service = { [SERIAL_OFFSET] = '0', '0', '0', '0', '0', '0', '0', '0', '0', '0' },
};

static long env_code(const char *name)
{
    const char *v = getenv(name);
    return (v && *v) ? strtol(v, NULL, 0) : 0;
}

int BA7N_Open(void)
{
    long fail = env_code("BA7N_STUB_OPEN_FAIL");
    if (fail) return (int)fail;
    m.open = 1;
    return 0;
}

int BA7N_Close(void)
{
    m.open = 0;
    return 0;
}

int BA7N_BusyChk(uint32_t timeout)
{
    (void)timeout;
    return m.open ? 0 : IFERR_ERR_EP2_RECV;
}

int BA7N_ReadStatus(status_t *st)
{
    if (!m.open) return IFERR_ERR_EP2_RECV;
    memset(st, 0, sizeof *st);
    st->h.cmd = 0xC1;
    st->h.len = sizeof *st - 2;
    st->status1 = m.mode;
    st->status2 = m.action;
    st->err_code = (uint16_t)env_code("BA7N_STUB_DEVICE_ERROR");
    st->total = m.total;
    st->male = m.male;
    st->female = m.female;
    memcpy(st->func, m.func, 4);
    st->paper = m.paper;
    return 0;
}

/* Frame length the device expects for each command, 0 for an unknown one. */
static uint32_t cmd_len(uint8_t cmd)
{
    switch (cmd) {
    case 0xC5: case 0xC8: return 3;
    case 0xC6: return sizeof(setting_t);
    case 0xC7: return 2;
    case 0xC9: return LEN_SERVICEINFO;
    case 0xCC: return sizeof(appinfo_t);
    default: return 0;
    }
}

int BA7N_Request(const uint8_t *cmd, uint32_t cmdLen, uint8_t *rsp, uint32_t rspLen)
{
    if (!m.open) return IFERR_ERR_EP1_SEND;
    if (cmdLen < 2) return IFERR_ERR_EP1_SEND;
    uint8_t c = cmd[0];

    if (c == 0xC7) {                   /* service information request: reply is T_SERVICEINFO */
        if (rspLen != LEN_SERVICEINFO) return IFERR_ERR_RSP_SIZE;
        memcpy(rsp, m.service, LEN_SERVICEINFO);
        rsp[0] = c;
        rsp[1] = LEN_SERVICEINFO - 2;
        return 0;
    }

    if (rspLen != sizeof(response_t)) return IFERR_ERR_RSP_SIZE;
    response_t r = { { c, 1 }, 0 };
    uint32_t want = cmd_len(c);
    if (want == 0 || cmdLen != want || cmd[1] != want - 2) {
        r.result = RESULT_CMD_ERROR;
    } else if (c == 0xC5) {
        m.action = cmd[2];
    } else if (c == 0xC8) {
        m.mode = cmd[2];
    } else if (c == 0xC6) {
        const setting_t *s = (const setting_t *)cmd;
        memcpy(m.func, s->func, 4);
        m.paper = s->paper;
        m.total = s->total;
        m.male = s->male;
        m.female = s->female;
    } else if (c == 0xC9) {
        memcpy(m.service, cmd, LEN_SERVICEINFO);
    } else if (c == 0xCC) {
        m.app_version = ((const appinfo_t *)cmd)->app_version;
    }
    memcpy(rsp, &r, sizeof r);
    return 0;
}

void BA7N_DllErrMsg(uint32_t err, char *buf)
{
    const char *t;
    switch (err) {
    case IFERR_ERR_EP1_OPEN:    t = "EP1 (send) open error"; break;
    case IFERR_ERR_EP2_OPEN:    t = "EP2 (receive) open error"; break;
    case IFERR_ERR_EP3_OPEN:    t = "EP3 (receive) open error"; break;
    case IFERR_ERR_EP1_SEND:    t = "EP1 send error"; break;
    case IFERR_ERR_BUSYTIMEOUT: t = "busy timeout"; break;
    case IFERR_ERR_EP2_RECV:    t = "EP2 receive error"; break;
    case IFERR_ERR_EP3_RECV:    t = "EP3 receive error"; break;
    case IFERR_ERR_RSP_UNMATCH: t = "response does not match the command"; break;
    case IFERR_ERR_RSP_SIZE:    t = "response size error"; break;
    default:                    t = "unknown error"; break;
    }
    snprintf(buf, 1024, "%s (0x%X)", t, err);
}
