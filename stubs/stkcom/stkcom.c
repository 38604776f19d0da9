/* Stand-in for STKCom.dll, the driver of the USB RF stick (CC1101 radio on a virtual COM port).
 * It finds one stick on any port name and carries its radio packets (byte 0 = count of the bytes
 * that follow) as UDP datagrams to and from the radio side of the device stand-in (stubs/devices,
 * RadioLink.vb) on this machine: host:port in the environment variable ELS5_RF_STICK
 * (default 127.0.0.1:19000). The CC1101 registers and PA table are kept as they are written.
 * Results: 0 ok, else the STK_ERROR codes that 002 lists (STKCom_Error). Only the calls that
 * STKCom2Dll's jobs make are served. Mono loads it for STKCom.dll through stkcom.targets. */
#include <stdint.h>
#include <string.h>
#include <stdlib.h>
#include <unistd.h>
#include <poll.h>
#include <arpa/inet.h>
#include <sys/socket.h>

#define API __attribute__((visibility("default")))
#define ERR_NOT_INITIALIZED 0x20000001u
#define ERR_VCP_NOT_OPENED 0x20000003u
#define ERR_BAD_LENGTH 0x20000004u
#define ERR_WAIT_ABANDONED 0x20000005u
#define ERR_TIMEOUT 0x20000006u
#define ERR_PHY_ACK_TIMEOUT 0x2000000Au
#define ERR_RECEIVE_TIMEOUT 0x2000000Bu

static int inited, sock = -1, autoNext, waiting;
static volatile int cancelled;
static uint8_t regs[256], patable[8], next[256];
static uint16_t nextLen;

API uint32_t STK_Init(int hWnd, const char *file) { inited = 1; return 0; }

API uint32_t STK_CloseVCP(void)
{
	if (sock < 0) return ERR_VCP_NOT_OPENED;
	close(sock); sock = -1;
	return 0;
}

API uint32_t STK_Exit(void) { if (sock >= 0) STK_CloseVCP(); inited = 0; return 0; }

API uint32_t STK_OpenVCP(const char *port, uint32_t baud, uint8_t parity, uint8_t size, uint8_t stop)
{
	if (!inited) return ERR_NOT_INITIALIZED;
	const char *e = getenv("ELS5_RF_STICK");
	char host[64] = "127.0.0.1";
	int p = 19000;
	if (e && *e) {
		const char *c = strrchr(e, ':');
		if (c) { size_t n = c - e < 63 ? c - e : 63; memcpy(host, e, n); host[n] = 0; p = atoi(c + 1); }
		else p = atoi(e);
	}
	struct sockaddr_in a = { 0 };
	a.sin_family = AF_INET; a.sin_port = htons(p);
	if (inet_pton(AF_INET, host, &a.sin_addr) != 1) return ERR_VCP_NOT_OPENED;
	if (sock >= 0) close(sock);
	sock = socket(AF_INET, SOCK_DGRAM, 0);
	if (sock < 0 || connect(sock, (struct sockaddr *)&a, sizeof a) != 0) { if (sock >= 0) close(sock); sock = -1; return ERR_VCP_NOT_OPENED; }
	return 0;
}

API uint32_t STK_reset(void) { return sock < 0 ? ERR_VCP_NOT_OPENED : 0; }

API uint32_t STK_getRegisterCC1101(uint8_t *adr, uint8_t *val) { if (sock < 0) return ERR_VCP_NOT_OPENED; *val = regs[*adr]; return 0; }
API uint32_t STK_setRegisterCC1101(uint8_t adr, uint8_t val) { if (sock < 0) return ERR_VCP_NOT_OPENED; regs[adr] = val; return 0; }
API uint32_t STK_setAllRegistersCC1101(const uint8_t *set) { if (sock < 0) return ERR_VCP_NOT_OPENED; memcpy(regs, set, 47); return 0; }

API uint32_t STK_setPATABLECC1101(const uint8_t *d, uint16_t len)
{
	if (sock < 0) return ERR_VCP_NOT_OPENED;
	if (len != 8) return ERR_BAD_LENGTH;
	memcpy(patable, d, 8);
	return 0;
}

API uint32_t STK_AutoSetNextReceive(int on) { autoNext = on; return 0; }
API uint32_t STK_GetAutoSetNextReceive(int *on) { *on = autoNext; return 0; }
API uint32_t STK_WaitingForReturnData(int on) { waiting = on; return 0; }
API uint32_t STK_GetWaitingForReturnData(int *on) { *on = waiting; return 0; }

/* A packet goes out as it is, count byte included (length wLength). */
static uint32_t send_packet(const uint8_t *d, uint16_t len)
{
	if (sock < 0) return ERR_VCP_NOT_OPENED;
	if (len < 2 || len > 255 || d[0] != len - 1) return ERR_BAD_LENGTH;
	return send(sock, d, len, 0) == len ? 0 : ERR_VCP_NOT_OPENED;
}

/* Waits up to ms (0: no limit) for the next packet; CancelReceive ends the wait. */
static uint32_t receive(uint32_t ms, uint8_t *out)
{
	uint8_t b[256];
	uint32_t waited = 0;
	cancelled = 0;
	for (;;) {
		if (sock < 0) return ERR_VCP_NOT_OPENED;
		if (cancelled) return ERR_WAIT_ABANDONED;
		struct pollfd p = { sock, POLLIN, 0 };
		if (poll(&p, 1, 20) > 0) {
			ssize_t n = recv(sock, b, sizeof b, 0);
			if (n >= 2 && b[0] == n - 1) { memcpy(out, b, n); return 0; }
			continue;
		}
		waited += 20;
		if (ms && waited >= ms) return ERR_TIMEOUT;
	}
}

API uint32_t STK_setNextRFPacket(const uint8_t *d, uint16_t len)
{
	if (sock < 0) return ERR_VCP_NOT_OPENED;
	if (len > sizeof next) return ERR_BAD_LENGTH;
	memcpy(next, d, len); nextLen = len;
	return 0;
}

API uint32_t STK_sendPacketBuffer(void) { uint32_t r = send_packet(next, nextLen); nextLen = 0; return r; }

API uint32_t STK_sendWORBurst(uint8_t adr, uint8_t hdr, uint16_t count, const uint8_t *d, uint16_t len) { return send_packet(d, len); }

/* Sends, waits for the Phy-ACK (02 | addr | PhyCtrl with bits 0-1 = 1) if asked, then for the
 * answer, which goes to recv. */
API uint32_t STK_SetRFPacketAndSendAndWait(const uint8_t *d, uint16_t len, uint32_t ms, uint8_t *recv, int waitAck, int setNextOk)
{
	uint32_t r = send_packet(d, len);
	if (r) return r;
	if (waitAck) {
		r = receive(ms, recv);
		if (r == ERR_TIMEOUT) return ERR_PHY_ACK_TIMEOUT;
		if (r) return r;
		if (recv[0] != 2 || (recv[2] & 3) != 1) return 0x3000FF00u | d[3];
	}
	r = receive(ms, recv);
	return r == ERR_TIMEOUT ? ERR_RECEIVE_TIMEOUT : r;
}

API uint32_t STK_sendWORBurstAndWait(uint8_t adr, uint8_t hdr, uint16_t count, const uint8_t *d, uint16_t len, uint32_t ms, uint8_t *recv, int waitAck, int setNextOk)
{
	return STK_SetRFPacketAndSendAndWait(d, len, ms, recv, waitAck, setNextOk);
}

API uint32_t STK_startReceiveAndWait(uint32_t ms, uint8_t *recv) { return receive(ms, recv); }

API uint32_t STK_CancelReceive(void) { cancelled = 1; return 0; }
