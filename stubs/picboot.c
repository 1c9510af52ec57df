/* Stand-in for PICBOOT.dll, the microcontroller bootloader's Windows DLL, which reaches the chip over
 * the serial port. This one holds the chip's memory itself: the nine functions UpdateMicroChip
 * declares, each returning what the module tests for. Laid as the file "bin\PICBOOT.dll". */
#include <string.h>

typedef struct {
    unsigned char BootCmd;
    short BootDatLen;
    int BootAddr;
    short BytesPerBlock;
    unsigned char BytesPerAddr;
    short MaxRetrys;
    short DeviceType;
} PIC;

#define MEMORY_BYTES 0x60000      /* program memory, two bytes per device address */
#define ERASE_BLOCK_BYTES 4096
#define DEVICE_ID_ADDRESS 0xFF0000
static const unsigned char device_id[4] = {0x26, 0x18, 0, 0};   /* 0x1826 = 6182 */
static const unsigned char version[2] = {4, 1};                  /* minor, major */
static unsigned char memory[MEMORY_BYTES];
static int port_open;   /* a COM port has one holder at a time: a second OpenPIC fails until ClosePIC */

static long byte_offset(int address, int bytes_per_address, int count)
{
    long offset = (long)address * bytes_per_address;
    return (offset >= 0 && count >= 0 && offset + count <= MEMORY_BYTES) ? offset : -1;
}

int OpenPIC(const char *com_port, int bit_rate, int read_timeout)
{
    (void)com_port; (void)bit_rate; (void)read_timeout;
    if (port_open) return -1;
    port_open = 1;
    return 1;
}

short ClosePIC(int handle)
{
    (void)handle;
    if (!port_open) return 0;
    port_open = 0;
    return 1;
}

short SendPacket(int handle, unsigned char *packet, short count)
{
    (void)handle; (void)packet;
    return count;
}

short GetPacket(int handle, unsigned char packet, short limit)
{
    (void)handle; (void)packet; (void)limit;
    return 0;
}

/* READ_VERSION (0) answers the version in bytes 2 and 3; READ_FLASH (1) answers packet[1] four-byte
 * instructions from the device address in bytes 2 to 4, after the five header bytes. */
short SendGetPacket(int handle, unsigned char *packet, short count, short limit, short retries)
{
    (void)handle; (void)count; (void)retries;
    if (packet[0] == 0 && limit >= 4) {
        memcpy(packet + 2, version, 2);
        return 4;
    }
    if (packet[0] == 1) {
        int length = packet[1] * 4;
        long offset = byte_offset(packet[2] | packet[3] << 8 | packet[4] << 16, 2, length);
        if (offset < 0 || 5 + length > limit) return -1;
        memcpy(packet + 5, memory + offset, length);
        return (short)(5 + length);
    }
    return -1;
}

short ReadPIC(int handle, PIC *pic, unsigned char *data)
{
    (void)handle;
    if (pic->BootAddr == DEVICE_ID_ADDRESS) {
        memcpy(data, device_id, pic->BootDatLen < 4 ? pic->BootDatLen : 4);
        return pic->BootDatLen;
    }
    long offset = byte_offset(pic->BootAddr, pic->BytesPerAddr, pic->BootDatLen);
    if (offset < 0) return -1;
    memcpy(data, memory + offset, pic->BootDatLen);
    return pic->BootDatLen;
}

short WritePIC(int handle, PIC *pic, unsigned char *data)
{
    (void)handle;
    long offset = byte_offset(pic->BootAddr, pic->BytesPerAddr, pic->BootDatLen);
    if (offset < 0) return -1;
    memcpy(memory + offset, data, pic->BootDatLen);
    return pic->BootDatLen;
}

short VerifyPIC(int handle, PIC pic, unsigned char data)
{
    (void)handle; (void)pic; (void)data;
    return 0;
}

short ErasePIC(int handle, int address, unsigned char blocks, unsigned char retries)
{
    (void)handle; (void)retries;
    long offset = byte_offset(address, 2, 0);
    if (offset < 0) return -1;
    long end = offset + (long)blocks * ERASE_BLOCK_BYTES;
    if (end > MEMORY_BYTES) end = MEMORY_BYTES;
    memset(memory + offset, 0xFF, end - offset);
    return blocks;
}
