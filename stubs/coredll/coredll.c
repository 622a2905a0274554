/* STAND-IN for the Windows CE system library coredll.dll (built as libcoredll.so, reached through a
   dllmap in the program's .config). It records every request in $STUB_LOG_DIR/coredll.log
   (default /tmp/stubs-log) and answers with plausible values. Strings arrive as UTF-8 (Mono's
   default marshalling) or as UTF-16 (declarations with CharSet.Unicode); both are read. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdarg.h>
#include <sys/stat.h>

static void record(const char *fmt, ...)
{
	const char *dir = getenv("STUB_LOG_DIR");
	char path[1024];
	if (!dir || !*dir) dir = "/tmp/stubs-log";
	mkdir(dir, 0777);
	snprintf(path, sizeof path, "%s/coredll.log", dir);
	FILE *f = fopen(path, "a");
	if (!f) return;
	va_list ap;
	va_start(ap, fmt);
	vfprintf(f, fmt, ap);
	va_end(ap);
	fputc('\n', f);
	fclose(f);
}

/* Copies a UTF-8 or UTF-16LE string argument into buf as plain text (non-ASCII as '?'). */
static const char *text(const void *p, char *buf, size_t n)
{
	const unsigned char *s = p;
	size_t i = 0;
	if (!s) return "(null)";
	if (s[0] && !s[1]) {
		const uint16_t *w = p;
		for (; w[i] && i < n - 1; i++) buf[i] = w[i] < 128 ? (char)w[i] : '?';
	} else {
		for (; s[i] && i < n - 1; i++) buf[i] = (char)s[i];
	}
	buf[i] = 0;
	return buf;
}

#define IOCTL_HAL_REBOOT 0x0101003C
static int clean_reboot;

int KernelIoControl(uint32_t code, void *in, uint32_t inSize, void *out, uint32_t outSize, uint32_t *returned)
{
	if (code == IOCTL_HAL_REBOOT)
		record("KernelIoControl IOCTL_HAL_REBOOT: %s reset", clean_reboot ? "hard" : "soft");
	else
		record("KernelIoControl 0x%08X", code);
	if (returned) *returned = 0;
	return 1;
}

void SetCleanRebootFlag(void)
{
	clean_reboot = 1;
	record("SetCleanRebootFlag");
}

void *LoadIcon(void *hInst, const void *name)
{
	char b[256];
	record("LoadIcon %p %s", hInst, (uintptr_t)name < 0x10000 ? "(id)" : text(name, b, sizeof b));
	return (void *)0x1C0;
}

void *GetModuleHandle(const void *name)
{
	char b[256];
	record("GetModuleHandle %s", text(name, b, sizeof b));
	return (void *)0x10000;
}

int SetWindowText(void *hWnd, const void *s)
{
	char b[256];
	record("SetWindowText %p %s", hWnd, text(s, b, sizeof b));
	return 1;
}

void *GetCapture(void) { record("GetCapture"); return 0; }
void *GetWindow(void *hWnd, int cmd) { record("GetWindow %p %d", hWnd, cmd); return 0; }

uint32_t SendMessage(void *hWnd, uint32_t msg, uintptr_t wParam, intptr_t lParam)
{
	record("SendMessage %p 0x%X %lu %ld", hWnd, msg, (unsigned long)wParam, (long)lParam);
	return 0;
}

/* The same name gives the same id in every process: a hash of the name, in 0xC000..0xFFFF. */
uint32_t RegisterWindowMessage(const void *name)
{
	char b[256];
	uint32_t h = 2166136261u;
	const char *s = text(name, b, sizeof b);
	for (const char *c = s; *c; c++) h = (h ^ (unsigned char)*c) * 16777619u;
	h = 0xC000 + h % 0x4000;
	record("RegisterWindowMessage %s = 0x%X", s, h);
	return h;
}

void SystemIdleTimerReset(void) { record("SystemIdleTimerReset"); }

/* The device's trust level: STUB_TRUST (0 none, 1 run, 2 full), full trust when unset. */
int CeGetCurrentTrust(void)
{
	const char *env = getenv("STUB_TRUST");
	int trust = env && *env ? atoi(env) : 2;
	record("CeGetCurrentTrust = %d", trust);
	return trust;
}

#define SPI_GETPLATFORMTYPE 257
/* SPI_GETPLATFORMTYPE writes "PocketPC", or "SmartPhone" when STUB_PLATFORM=SmartPhone, as UTF-16
   into pvParam (uiParam bytes long). */
int SystemParametersInfo(uint32_t action, uint32_t uiParam, void *pvParam, uint32_t winIni)
{
	if (action != SPI_GETPLATFORMTYPE || !pvParam) {
		record("SystemParametersInfo %u", action);
		return 0;
	}
	const char *env = getenv("STUB_PLATFORM");
	const char *p = env && !strcmp(env, "SmartPhone") ? "SmartPhone" : "PocketPC";
	uint16_t *w = pvParam;
	size_t i, n = uiParam / 2;
	for (i = 0; p[i] && i + 1 < n; i++) w[i] = (uint16_t)p[i];
	if (n) w[i] = 0;
	record("SystemParametersInfo SPI_GETPLATFORMTYPE = %s", p);
	return n > strlen(p);
}

/* ---- Device stand-ins (H-POS): the GPS receiver's serial port, the Wi-Fi adapter and the phone's
   radio, kept in stubs/Devices/devices.c. ---- */
#include "../Devices/devices.c"
