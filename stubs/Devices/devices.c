/* STAND-IN for the devices Velmetor positions with: the GPS receiver behind a serial port, the
   Wi-Fi adapter (NDISUIO) and the phone's radio (RIL). Compiled into the coredll stand-in
   (stubs/coredll/coredll.c includes this file), so it answers the Windows CE calls the library
   makes: FindFirstDevice/FindNextDevice/FindClose (the serial ports), CreateFile/ReadFile/
   WriteFile/CloseHandle/SetCommState on "COMn:", RegisterDevice/DeregisterDevice of a Bluetooth
   serial port (btd.dll) or of another driver's port (a virtual port: opens, stays silent),
   DeviceIoControl(IOCTL_NDISUIO_QUERY_OID_VALUE, OID_802_11_BSSID_LIST) on "UIO1:",
   SetDevicePower, and ril.dll's RIL_Initialize, RIL_GetCellTowerInfo, RIL_DevSpecific (neighbour
   cells) and RIL_Deinitialize.
   What the devices report comes from files in $STUB_DEVICE_DIR (default /tmp/stubs-device), read
   anew on every request or loop, so a tester can change them while the program runs:
     COMn.nmea       the device's serial port COMn: (only ports with a file exist) and what it
                     receives: a GPS receiver's NMEA sentences, replayed in a loop, one line every
                     200 ms (an empty file is a silent port)
     <ADDR>.nmea     the same for the Bluetooth GPS with that address (12 hex digits, as in
                     bluetooth.txt)
     wifi.txt        access points in range, lines "bssid ssid rssi" (e.g. 00:11:22:33:44:55 home -60);
                     without the file the device has no Wi-Fi adapter
     cells.txt       cells in range, lines "mcc mnc lac cid signal" (signal in dBm), the serving cell
                     first; without the file the device has no phone
   Every request is recorded in $STUB_LOG_DIR/coredll.log; what is written to port COMn: is
   appended to $STUB_LOG_DIR/COMn.out. */
#include <unistd.h>
#include <dirent.h>

#define INVALID_HANDLE ((void *)(intptr_t)-1)
#define PORT_HANDLE 0x5000
#define UIO_HANDLE ((void *)0x6000)
#define BT_HANDLE 0x7000
#define RIL_HANDLE ((void *)0x8000)
#define MAX_PORTS 16

static int access_ok(const char *path)
{
	return access(path, R_OK) == 0;
}

static const char *device_file(const char *name, char *path, size_t n)
{
	const char *dir = getenv("STUB_DEVICE_DIR");
	snprintf(path, n, "%s/%s", dir && *dir ? dir : "/tmp/stubs-device", name);
	return path;
}

/* Ports registered with RegisterDevice: COM index -> 1 Bluetooth (with the device address) or
   2 another driver's (virtual) port. */
static uint64_t bt_address[10];
static int bt_registered[10];

struct port {
	int open, index;
	FILE *f;
	char pending[256];
	size_t pos, len;
};
static struct port ports[MAX_PORTS];

/* The NMEA file that feeds port COMn: the Bluetooth device's when one is registered there. */
static FILE *open_nmea(int index)
{
	char name[64], path[1024];
	if (index >= 0 && index < 10 && bt_registered[index] == 1)
		snprintf(name, sizeof name, "%012llX.nmea", (unsigned long long)bt_address[index]);
	else
		snprintf(name, sizeof name, "COM%d.nmea", index);
	return fopen(device_file(name, path, sizeof path), "r");
}

void *CreateFileW(const void *name, uint32_t access, uint32_t share, void *sec, uint32_t disp, uint32_t flags, void *tmpl)
{
	char b[256], path[1024];
	const char *s = text(name, b, sizeof b);
	int index;
	if (!strcmp(s, "UIO1:")) {
		int present = access_ok(device_file("wifi.txt", path, sizeof path));
		record("CreateFile UIO1: = %s", present ? "Wi-Fi adapter" : "no Wi-Fi adapter");
		return present ? UIO_HANDLE : INVALID_HANDLE;
	}
	if (sscanf(s, "COM%d:", &index) == 1 && index >= 0)
		for (int i = 0; i < MAX_PORTS; i++)
			if (!ports[i].open) {
				FILE *f = open_nmea(index);
				if (!f && !(index < 10 && bt_registered[index] == 2))
					break;
				memset(&ports[i], 0, sizeof ports[i]);
				ports[i].open = 1;
				ports[i].index = index;
				ports[i].f = f;
				record("CreateFile %s", s);
				return (void *)(intptr_t)(PORT_HANDLE + i);
			}
	record("CreateFile %s = not found", s);
	return INVALID_HANDLE;
}

static struct port *port_of(void *h)
{
	intptr_t i = (intptr_t)h - PORT_HANDLE;
	return i >= 0 && i < MAX_PORTS && ports[i].open ? &ports[i] : 0;
}

/* One line of the receiver's file every 200 ms, looping (and re-reading the file) at its end. */
int ReadFile(void *h, void *buf, uint32_t n, uint32_t *done, void *ovl)
{
	struct port *p = port_of(h);
	*done = 0;
	if (!p)
		return 0;
	if (p->pos == p->len) {
		usleep(200000);
		if (!p->f && !(p->f = open_nmea(p->index)))
			return 1;
		if (!fgets(p->pending, sizeof p->pending - 2, p->f)) {
			fclose(p->f);
			p->f = open_nmea(p->index);
			if (!p->f || !fgets(p->pending, sizeof p->pending - 2, p->f))
				return 1;
		}
		p->len = strcspn(p->pending, "\r\n");
		strcpy(p->pending + p->len, "\r\n");
		p->len += 2;
		p->pos = 0;
	}
	*done = p->len - p->pos < n ? (uint32_t)(p->len - p->pos) : n;
	memcpy(buf, p->pending + p->pos, *done);
	p->pos += *done;
	return 1;
}

int CloseHandle(void *h)
{
	struct port *p = port_of(h);
	if (p) {
		record("CloseHandle COM%d:", p->index);
		if (p->f)
			fclose(p->f);
		p->open = 0;
	}
	return 1;
}

/* DEVMGR_DEVICE_INFORMATION; the ports are the files COMn.nmea, the driver key names a GPS
   receiver (a file with sentences) or a plain serial port (an empty file). */
struct devinfo {
	uint32_t size;
	void *device, *parent;
	uint16_t legacy[6], key[260], name[260], bus[260];
};
static DIR *port_dir;

static void wide(uint16_t *to, const char *from, size_t n)
{
	size_t i = 0;
	for (; from[i] && i < n - 1; i++) to[i] = (uint16_t)from[i];
	to[i] = 0;
}

int FindNextDevice(void *h, struct devinfo *info)
{
	struct dirent *e;
	char path[1024], b[64];
	int index;
	struct stat st;
	while (h == (void *)&port_dir && port_dir && (e = readdir(port_dir)))
		if (sscanf(e->d_name, "COM%d.nm%2s", &index, b) == 2 && !strcmp(b, "ea") && index >= 0 && index < 10) {
			snprintf(b, sizeof b, "COM%d:", index);
			wide(info->legacy, b, 6);
			stat(device_file(e->d_name, path, sizeof path), &st);
			wide(info->key, st.st_size ? "Drivers\\BuiltIn\\GPS" : "Drivers\\BuiltIn\\Serial", 260);
			snprintf(b, sizeof b, "$device\\COM%d", index);
			wide(info->name, b, 260);
			record("FindNextDevice COM%d:", index);
			return 1;
		}
	return 0;
}

void *FindFirstDevice(int search, const void *param, struct devinfo *info)
{
	char path[1024];
	if (port_dir)
		closedir(port_dir);
	port_dir = opendir(device_file("", path, sizeof path));
	return FindNextDevice(&port_dir, info) ? (void *)&port_dir : INVALID_HANDLE;
}

int FindClose(void *h)
{
	if (h == (void *)&port_dir && port_dir) {
		closedir(port_dir);
		port_dir = 0;
	}
	return 1;
}

int WriteFile(void *h, const void *buf, uint32_t n, uint32_t *done, void *ovl)
{
	struct port *p = port_of(h);
	char name[32], path[1024];
	const char *dir = getenv("STUB_LOG_DIR");
	*done = 0;
	if (!p)
		return 0;
	snprintf(name, sizeof name, "COM%d.out", p->index);
	snprintf(path, sizeof path, "%s/%s", dir && *dir ? dir : "/tmp/stubs-log", name);
	FILE *f = fopen(path, "ab");
	if (!f)
		return 0;
	*done = fwrite(buf, 1, n, f);
	fclose(f);
	return 1;
}

/* DCB: DCBlength, BaudRate, ... */
int SetCommState(void *h, const uint32_t *dcb)
{
	struct port *p = port_of(h);
	if (!p)
		return 0;
	record("SetCommState COM%d: %u baud", p->index, dcb[1]);
	return 1;
}

/* PORTEMUPortParams: channel, flocal, BT_ADDR device (8-byte aligned), ... */
void *RegisterDevice(const void *prefix, uint32_t index, const void *lib, const uint8_t *info)
{
	char b1[32], b2[64];
	uint64_t addr;
	text(prefix, b1, sizeof b1);
	text(lib, b2, sizeof b2);
	if (strcmp(b1, "COM") || index > 9) {
		record("RegisterDevice %s%u %s = failed", b1, index, b2);
		return 0;
	}
	if (strcmp(b2, "btd.dll") || !info) {
		bt_registered[index] = 2;
		record("RegisterDevice COM%u: %s", index, b2);
		return (void *)(intptr_t)(BT_HANDLE + index);
	}
	memcpy(&addr, info + 8, sizeof addr);
	bt_address[index] = addr;
	bt_registered[index] = 1;
	record("RegisterDevice COM%u: %s device %012llX", index, b2, (unsigned long long)addr);
	return (void *)(intptr_t)(BT_HANDLE + index);
}

int DeregisterDevice(void *h)
{
	intptr_t index = (intptr_t)h - BT_HANDLE;
	if (index < 0 || index > 9)
		return 0;
	bt_registered[index] = 0;
	record("DeregisterDevice COM%d:", (int)index);
	return 1;
}

uint32_t SetDevicePower(const void *device, uint32_t flags, int state)
{
	char b[256];
	record("SetDevicePower %s D%d", text(device, b, sizeof b), state);
	return 0;
}

#define IOCTL_NDISUIO_QUERY_OID_VALUE 0x00120804
#define OID_802_11_BSSID_LIST 0x0D010217
#define WLAN_BSSID_SIZE 104

/* NDISUIO_QUERY_OID { Oid; ptcDeviceName; Data } with Data an NDIS_802_11_BSSID_LIST of
   NDIS_WLAN_BSSID entries (Length, MacAddress[6], Reserved[2], Ssid {Length, [32]}, Privacy, Rssi, ...). */
int DeviceIoControl(void *h, uint32_t code, void *in, uint32_t inSize, uint8_t *out, uint32_t outSize, uint32_t *returned, void *ovl)
{
	char path[1024], line[256], ssid[33];
	unsigned mac[6];
	int rssi, count = 0;
	size_t data = 2 * sizeof(void *);
	if (returned)
		*returned = 0;
	if (h != UIO_HANDLE || code != IOCTL_NDISUIO_QUERY_OID_VALUE || !out || outSize < data + 4
		|| *(uint32_t *)out != OID_802_11_BSSID_LIST) {
		record("DeviceIoControl %p 0x%08X = not supported", h, code);
		return 0;
	}
	FILE *f = fopen(device_file("wifi.txt", path, sizeof path), "r");
	memset(out + data, 0, outSize - data);
	while (f && fgets(line, sizeof line, f) && data + 4 + (count + 1) * WLAN_BSSID_SIZE <= outSize) {
		if (sscanf(line, "%x:%x:%x:%x:%x:%x %32s %d", &mac[0], &mac[1], &mac[2], &mac[3], &mac[4], &mac[5], ssid, &rssi) != 8)
			continue;
		uint8_t *e = out + data + 4 + count * WLAN_BSSID_SIZE;
		uint32_t len = WLAN_BSSID_SIZE, slen = strlen(ssid);
		memcpy(e, &len, 4);
		for (int i = 0; i < 6; i++)
			e[4 + i] = (uint8_t)mac[i];
		memcpy(e + 12, &slen, 4);
		memcpy(e + 16, ssid, slen);
		memcpy(e + 52, &rssi, 4);
		count++;
	}
	if (f)
		fclose(f);
	memcpy(out + data, &count, 4);
	if (returned)
		*returned = data + 4 + count * WLAN_BSSID_SIZE;
	record("DeviceIoControl UIO1: OID_802_11_BSSID_LIST = %d access points", count);
	return 1;
}

/* ril.dll: results arrive through the result callback given to RIL_Initialize (called here before
   the call returns). RILCELLTOWERINFO is 140 bytes: cbSize, dwParams, dwMobileCountryCode,
   dwMobileNetworkCode, dwLocationAreaCode, dwCellID, dwBaseStationID, dwBroadcastControlChannel,
   dwRxLevel (signal + 110), ... */
typedef void (*ril_result)(uint32_t code, int32_t id, const void *data, uint32_t size, uint32_t param);
static ril_result ril_callback;
static uint32_t ril_param;
static int32_t ril_id;
#define CELL_SIZE 140

int32_t RIL_Initialize(uint32_t index, ril_result result, void *notify, uint32_t classes, uint32_t param, void **hril)
{
	char path[1024];
	if (!access_ok(device_file("cells.txt", path, sizeof path))) {
		record("RIL_Initialize = no radio");
		return (int32_t)0x80004005;
	}
	ril_callback = result;
	ril_param = param;
	*hril = RIL_HANDLE;
	record("RIL_Initialize");
	return 0;
}

/* Answers with the first max cells of cells.txt. */
static int32_t ril_cells(const char *call, int max)
{
	char path[1024], line[256];
	uint32_t cells[16][CELL_SIZE / 4], v[5];
	int n = 0;
	int signal;
	FILE *f = fopen(device_file("cells.txt", path, sizeof path), "r");
	memset(cells, 0, sizeof cells);
	while (f && n < max && n < 16 && fgets(line, sizeof line, f)) {
		if (sscanf(line, "%u %u %u %u %d", &v[0], &v[1], &v[2], &v[3], &signal) != 5)
			continue;
		cells[n][0] = CELL_SIZE;
		cells[n][1] = 0x3F;
		memcpy(&cells[n][2], v, 4 * sizeof v[0]);
		cells[n][8] = (uint32_t)(signal + 110);
		n++;
	}
	if (f)
		fclose(f);
	record("%s = %d cells", call, n);
	if (ril_callback)
		ril_callback(n ? 1 : 3, ++ril_id, cells, n * CELL_SIZE, ril_param);
	return ril_id;
}

int32_t RIL_GetCellTowerInfo(void *hril)
{
	return hril == RIL_HANDLE ? ril_cells("RIL_GetCellTowerInfo", 1) : (int32_t)0x80004005;
}

/* The radio-specific request for the neighbouring cells' details (all cells in range). */
int32_t RIL_DevSpecific(void *hril, const void *params, uint32_t size)
{
	return hril == RIL_HANDLE ? ril_cells("RIL_DevSpecific neighbour cells", 16) : (int32_t)0x80004005;
}

int32_t RIL_Deinitialize(void *hril)
{
	record("RIL_Deinitialize");
	ril_callback = 0;
	return 0;
}
