/* Stand-in for ZModbusSdk.dll: the calls of src/Module1.vb, done by libmodbus. */
#include <modbus.h>
#include <string.h>
#define N 64
/* c: handle i's connection, to unit id (-1 keeps the last) */
#define GET(id) modbus_t *c = i > 0 && i < N ? h[i] : 0; if (!c) return 1; modbus_set_slave(c, id)
static modbus_t *h[N];
static int add(modbus_t *c, int ms)
{
    int i = 1;
    while (i < N && h[i]) i++;
    if (!c) return 0;
    modbus_set_response_timeout(c, ms / 1000, ms % 1000 * 1000);
    if (i == N || modbus_connect(c)) { modbus_free(c); return 0; }
    return h[i] = c, i;
}
int ZMB_TCPConnectMDBServer(char *ip, int port, int ms) { return add(modbus_new_tcp(ip, port), ms); }
int ZMB_SerConnectMDBServer(int ascii, char *com, int baud, int bits, int par, int stop, int dtr, int rts, int cts, int dsr, int ms)
{
    return ascii ? 0 : add(modbus_new_rtu(com, baud, par == 1 ? 'O' : par == 2 ? 'E' : 'N', bits, stop == 2 ? 2 : 1), ms);
}
int ZMB_DisConnectMDBServer(int i) { GET(-1); modbus_close(c); modbus_free(c); h[i] = 0; return 0; }
int ZMB_ReadCoil(int i, int id, int a, int n, uint8_t *r, int t) { GET(id); return modbus_read_bits(c, a, n, r) != n; }
int ZMB_ReadInput(int i, int id, int a, int n, int *r, int t)
{
    uint8_t b[MODBUS_MAX_READ_BITS];
    GET(id); if (modbus_read_input_bits(c, a, n, b) != n) return 1;
    while (n--) r[n] = b[n];
    return 0;
}
int ZMB_ReadHoldReg(int i, int id, int a, int n, uint16_t *r, int t) { GET(id); return modbus_read_registers(c, a, n, r) != n; }
int ZMB_ReadInputReg(int i, int id, int a, int n, int *r, int t)
{
    uint16_t b[MODBUS_MAX_READ_REGISTERS];
    GET(id); if (modbus_read_input_registers(c, a, n, b) != n) return 1;
    while (n--) r[n] = b[n];
    return 0;
}
int ZMB_WriteCoilSingle(int i, int id, int a, int v, int t) { GET(id); return modbus_write_bit(c, a, v != 0) != 1; }
int ZMB_WriteCoilMulitiple(int i, int id, int a, int n, uint8_t *p, int t) { GET(id); return modbus_write_bits(c, a, n, p) != n; }
int ZMB_WriteRegSingle(int i, int id, int a, int v, int t) { GET(id); return modbus_write_register(c, a, v) != 1; }
int ZMB_WriteRegMulitiple(int i, int id, int a, int n, uint16_t *p, int t) { GET(id); return modbus_write_registers(c, a, n, p) != n; }
/* Raw request and reply: unit id, function code, data; no TCP header, no CRC. */
int ZMB_WriteCmdBuf(int i, uint8_t *p, int n, int t) { GET(p[0]); return modbus_send_raw_request(c, p, n) < 0; }
int ZMB_ReadRecBuf(int i, uint8_t *p, int len, int *got, int t)
{
    uint8_t r[MODBUS_MAX_ADU_LENGTH];
    int k, n;
    GET(-1); if ((n = modbus_receive_confirmation(c, r)) < 0) return 1;
    k = modbus_get_header_length(c) - 1; /* TCP: 6 bytes before the unit id; RTU: a CRC after */
    n -= k ? k : 2;
    memcpy(p, r + k, *got = n < len ? n : len);
    return 0;
}
