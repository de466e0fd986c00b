/* Stand-in for a Modbus device: `device PORT` serves TCP on 127.0.0.1, `device PATH` RTU as unit 1
   on a pseudo-terminal linked at PATH. Its inputs read its 100 coils and 100 holding registers. */
#define _XOPEN_SOURCE 600
#include <modbus.h>
#include <fcntl.h>
#include <stdlib.h>
#include <unistd.h>
int main(int argc, char **argv)
{
    modbus_mapping_t *m = modbus_mapping_new(100, 100, 100, 100);
    uint8_t q[MODBUS_MAX_ADU_LENGTH];
    int port = atoi(argv[1]), s, n;
    modbus_t *c = port ? modbus_new_tcp("127.0.0.1", port) : modbus_new_rtu(argv[1], 9600, 'N', 8, 1);
    m->tab_input_bits = m->tab_bits;
    m->tab_input_registers = m->tab_registers;
    if (port) s = modbus_tcp_listen(c, 1);
    else {
        s = posix_openpt(O_RDWR | O_NOCTTY);
        grantpt(s);
        unlockpt(s);
        open(ptsname(s), O_RDWR); /* keeps the line up between clients */
        unlink(argv[1]);
        symlink(ptsname(s), argv[1]);
        modbus_set_socket(c, s);
        modbus_set_slave(c, 1);
    }
    for (;;) {
        if (port) modbus_tcp_accept(c, &s);
        while ((n = modbus_receive(c, q)) >= 0)
            if (n) modbus_reply(c, q, n, m);
        if (port) modbus_close(c);
    }
}
