/* Stands in for the RMS licence decoding library lsdcod32.dll: opens and closes decode handles and
   refuses every licence string and revocation ticket (it decodes nothing). */
#include <stdio.h>

#define VLScg_DECRYPT_FAIL 20
#define VLScg_BAD_HANDLE 33
static unsigned last[64];

unsigned VLScgInitialize(int *h) { static int next = 1; *h = next++ % 64; last[*h] = 0; return 0; }
unsigned VLScgCleanup(int *h) { *h = 0; return 0; }
unsigned VLScgReset(int h, void *code) { return h > 0 && h < 64 ? 0 : VLScg_BAD_HANDLE; }
unsigned VLScgDecodeLicenseExt(int h, const char *lic, char *out, int *len, void *code)
{
    if (h <= 0 || h >= 64) return VLScg_BAD_HANDLE;
    if (out && len && *len > 0) out[0] = 0;
    if (len) *len = 0;
    return last[h] = VLScg_DECRYPT_FAIL;
}
unsigned VLScgGetErrorMessage(int h, char *buf, int size)
{
    if (h <= 0 || h >= 64) return VLScg_BAD_HANDLE;
    snprintf(buf, size, last[h] ? "Error[%u]: licence string not decoded: no licence decoding library here" : "", last[h]);
    return 0;
}
unsigned VLScgDecodeLicenseRevocationTicket(const char *t, int n, const char *k, int kn, void *info) { return VLScg_DECRYPT_FAIL; }
unsigned VLScgDecodeLicenseRevocationTicketExt(const char *t, int n, void *b, unsigned bn, const char *k, int kn,
    void *old, void *info, unsigned *size, unsigned *unused) { return VLScg_DECRYPT_FAIL; }
