// Stand-in for PandorasAutomation.dll, the native library of the media server's automation SDK.
// Built as libPandorasAutomation.so by PandorasAutomation.targets; Mono finds it beside the program under the
// name the code uses. It exports only the functions the programs call, with their signatures:
// - automation (011 Main.vb): each call goes to the stand-in media server (stubs/MediaServer) as one text line,
//   over TCP to the address the program gives, on port PB_AUTOMATION_PORT (default 6210);
// - image functions (014 PBA.vb): DDS DXT1/DXT5 and YCoCg DXT5 through libsquish, the 32-bit bitmap as a BMP
//   with alpha, SNP through libsnappy.
// Boolean arguments come as 4-byte BOOL. Image pixels come and go as the programs lock them: BGR (24 bit) or
// BGRA (32 bit), top row first. Functions that fill a buffer return the bytes written, 0 when they can't.
#include <squish.h>
#include <snappy-c.h>
#include <string>
#include <cstdio>
#include <cstdlib>
#include <cstring>
#include <cstdint>
#include <pthread.h>
#include <unistd.h>
#include <fcntl.h>
#include <poll.h>
#include <netdb.h>
#include <sys/socket.h>

typedef uint8_t u8;

// ---------------------------------------------------------------- automation

static pthread_mutex_t g_lock = PTHREAD_MUTEX_INITIALIZER;
static int g_sock = -1;

static void CloseConnection()
{
    if (g_sock >= 0) close(g_sock);
    g_sock = -1;
}

// Connects to host on PB_AUTOMATION_PORT, waiting at most 2 s.
static bool Connect(const char* host)
{
    const char* port = getenv("PB_AUTOMATION_PORT");
    if (port == NULL || *port == 0) port = "6210";
    addrinfo hints = {}, *res = NULL;
    hints.ai_family = AF_UNSPEC;
    hints.ai_socktype = SOCK_STREAM;
    if (host == NULL || getaddrinfo(host, port, &hints, &res) != 0) return false;
    for (addrinfo* a = res; a != NULL && g_sock < 0; a = a->ai_next)
    {
        int s = socket(a->ai_family, a->ai_socktype, a->ai_protocol);
        if (s < 0) continue;
        int flags = fcntl(s, F_GETFL, 0);
        fcntl(s, F_SETFL, flags | O_NONBLOCK);
        int rc = connect(s, a->ai_addr, a->ai_addrlen);
        if (rc != 0)
        {
            pollfd p = { s, POLLOUT, 0 };
            int err = 0;
            socklen_t len = sizeof(err);
            if (poll(&p, 1, 2000) == 1 && getsockopt(s, SOL_SOCKET, SO_ERROR, &err, &len) == 0 && err == 0) rc = 0;
        }
        fcntl(s, F_SETFL, flags);
        if (rc == 0) g_sock = s; else close(s);
    }
    freeaddrinfo(res);
    return g_sock >= 0;
}

// Sends one line; a failed send drops the connection.
static bool SendLine(const std::string& line)
{
    if (g_sock < 0) return false;
    std::string data = line + "\n";
    size_t done = 0;
    while (done < data.size())
    {
        ssize_t n = send(g_sock, data.data() + done, data.size() - done, MSG_NOSIGNAL);
        if (n <= 0) { CloseConnection(); return false; }
        done += (size_t)n;
    }
    return true;
}

static std::string Quote(const char* s)
{
    std::string q = "\"";
    for (; s != NULL && *s; s++)
    {
        if (*s == '"') q += '"';
        q += (*s == '\n' || *s == '\r') ? ' ' : *s;
    }
    return q + "\"";
}

static const char* Bool(int b) { return b ? "True" : "False"; }

static std::string Number(double v)
{
    char buf[64];
    snprintf(buf, sizeof(buf), "%.15g", v);
    for (char* c = buf; *c; c++) if (*c == ',') *c = '.';
    return buf;
}

static bool Initialize(const char* name, const char* ipString, int domainNumber, const char* tail)
{
    pthread_mutex_lock(&g_lock);
    CloseConnection();
    bool ok = Connect(ipString) &&
              SendLine(std::string(name) + " " + Quote(ipString) + " " + std::to_string(domainNumber) + tail);
    pthread_mutex_unlock(&g_lock);
    return ok;
}

extern "C" int AutoInitializeTCP(const char* ipString, int domainNumber, int waitForConnection)
{
    // The connect is always waited for (at most 2 s); every caller asks for that.
    return Initialize("AutoInitializeTCP", ipString, domainNumber, waitForConnection ? " True" : " False");
}

extern "C" void AutoInitialize(const char* ipString, int domainNumber)
{
    Initialize("AutoInitialize", ipString, domainNumber, "");
}

extern "C" void AutoUnInitialize()
{
    pthread_mutex_lock(&g_lock);
    SendLine("AutoUnInitialize");
    CloseConnection();
    pthread_mutex_unlock(&g_lock);
}

extern "C" int AutoSetParamDoubleExtended(int siteNum, int deviceNum, const char* ParamName, double value, int silent, int direct)
{
    pthread_mutex_lock(&g_lock);
    bool ok = SendLine("AutoSetParamDoubleExtended " + std::to_string(siteNum) + " " + std::to_string(deviceNum) + " " +
                       Quote(ParamName) + " " + Number(value) + " " + Bool(silent) + " " + Bool(direct));
    pthread_mutex_unlock(&g_lock);
    return ok;
}

// ---------------------------------------------------------------- DDS (DXT1 / DXT5, YCoCg in DXT5)

static const int DdsHeaderSize = 128;

static void Put32(u8* p, uint32_t v) { p[0] = (u8)v; p[1] = (u8)(v >> 8); p[2] = (u8)(v >> 16); p[3] = (u8)(v >> 24); }
static uint32_t Get32(const u8* p) { return p[0] | (p[1] << 8) | (p[2] << 16) | ((uint32_t)p[3] << 24); }

static int DdsFlags(bool alpha) { return alpha ? squish::kDxt5 : squish::kDxt1; }

// Reads the size and block format of a DDS file; false if it is no DXT1/3/5 DDS.
static bool ReadDdsHeader(const u8* p, int size, int* width, int* height, int* flags)
{
    if (p == NULL || size < DdsHeaderSize || memcmp(p, "DDS ", 4) != 0) return false;
    const u8* fourCC = p + 84;
    if (memcmp(fourCC, "DXT1", 4) == 0) *flags = squish::kDxt1;
    else if (memcmp(fourCC, "DXT3", 4) == 0) *flags = squish::kDxt3;
    else if (memcmp(fourCC, "DXT5", 4) == 0) *flags = squish::kDxt5;
    else return false;
    *height = (int)Get32(p + 12);
    *width = (int)Get32(p + 16);
    return *width > 0 && *height > 0 &&
           size >= DdsHeaderSize + squish::GetStorageRequirements(*width, *height, *flags);
}

static u8 Clamp(int v) { return (u8)(v < 0 ? 0 : v > 255 ? 255 : v); }

// Locked pixels (BGR or BGRA rows, stride apart) to RGBA for squish; bytes past the buffer read as 0.
static void ToRgba(const u8* src, int stride, int size, int width, int height, bool alpha, u8* rgba, bool ycocg)
{
    int bpp = alpha ? 4 : 3;
    for (int y = 0; y < height; y++)
        for (int x = 0; x < width; x++)
        {
            long at = (long)y * stride + (long)x * bpp;
            u8 px[4] = { 0, 0, 0, 255 };
            for (int i = 0; i < bpp; i++) if (at + i < size) px[i] = src[at + i];
            u8* d = rgba + ((long)y * width + x) * 4;
            int b = px[0], g = px[1], r = px[2];
            if (ycocg)
            {
                // Co, Cg (offset by 128), scale 1 (blue 0) and Y in alpha: the YCoCg layout of DXT5.
                d[0] = Clamp(((2 * r - 2 * b + 2) >> 2) + 128);
                d[1] = Clamp(((-r + 2 * g - b + 2) >> 2) + 128);
                d[2] = 0;
                d[3] = Clamp((r + 2 * g + b + 2) >> 2);
            }
            else { d[0] = (u8)r; d[1] = (u8)g; d[2] = (u8)b; d[3] = px[3]; }
        }
}

// RGBA from squish to BGRA (or BGR) rows without padding.
static int FromRgba(const u8* rgba, int width, int height, bool alpha, u8* dst, int size, bool ycocg)
{
    int bpp = alpha ? 4 : 3;
    if ((long)width * height * bpp > size) return 0;
    for (long i = 0; i < (long)width * height; i++)
    {
        const u8* s = rgba + i * 4;
        u8* d = dst + i * bpp;
        int r = s[0], g = s[1], b = s[2], a = s[3];
        if (ycocg)
        {
            int scale = (s[2] >> 3) + 1;
            int co = (s[0] - 128) / scale, cg = (s[1] - 128) / scale, y = s[3];
            r = Clamp(y + co - cg); g = Clamp(y + cg); b = Clamp(y - co - cg); a = 255;
        }
        d[0] = (u8)b; d[1] = (u8)g; d[2] = (u8)r;
        if (alpha) d[3] = (u8)a;
    }
    return width * height * bpp;
}

extern "C" int AutoDdsGetCompressedDataSize(int* pWidth, int* pHeight, int withAlpha)
{
    if (*pWidth <= 0 || *pHeight <= 0) return 0;
    return DdsHeaderSize + squish::GetStorageRequirements(*pWidth, *pHeight, DdsFlags(withAlpha));
}

static int Compress(const u8* pUncompressedData, int uncompressedStride, int uncompressedDataSize, int uncompressedWidth,
                    int uncompressedHeight, int uncompressedHasAlpha, u8* pCompressedData, int compressedDataSize,
                    int compressedWidth, int compressedHeight, int compressedHasAlpha, bool ycocg)
{
    int flags = DdsFlags(compressedHasAlpha);
    int width = compressedWidth, height = compressedHeight;
    if (width != uncompressedWidth || height != uncompressedHeight || width <= 0 || height <= 0) return 0;
    int blocks = squish::GetStorageRequirements(width, height, flags);
    if (compressedDataSize < DdsHeaderSize + blocks) return 0;
    u8* rgba = (u8*)malloc((size_t)width * height * 4);
    if (rgba == NULL) return 0;
    ToRgba(pUncompressedData, uncompressedStride, uncompressedDataSize, width, height, uncompressedHasAlpha, rgba, ycocg);
    u8* h = pCompressedData;
    memset(h, 0, DdsHeaderSize);
    memcpy(h, "DDS ", 4);
    Put32(h + 4, 124);
    Put32(h + 8, 0x1 | 0x2 | 0x4 | 0x1000 | 0x80000);  // caps, height, width, pixel format, linear size
    Put32(h + 12, height);
    Put32(h + 16, width);
    Put32(h + 20, blocks);
    Put32(h + 76, 32);
    Put32(h + 80, 0x4);  // four-CC
    memcpy(h + 84, flags == squish::kDxt5 ? "DXT5" : "DXT1", 4);
    Put32(h + 108, 0x1000);  // texture
    squish::CompressImage(rgba, width, height, pCompressedData + DdsHeaderSize, flags);
    free(rgba);
    return DdsHeaderSize + blocks;
}

// assumePremultipliedAlpha: the pixels are compressed as given.
extern "C" int AutoDdsCompress(const u8* pUncompressedData, int uncompressedStride, int uncompressedDataSize,
                               int uncompressedWidth, int uncompressedHeight, int uncompressedHasAlpha, u8* pCompressedData,
                               int compressedDataSize, int compressedWidth, int compressedHeight, int compressedHasAlpha,
                               int assumePremultipliedAlpha)
{
    return Compress(pUncompressedData, uncompressedStride, uncompressedDataSize, uncompressedWidth, uncompressedHeight,
                    uncompressedHasAlpha, pCompressedData, compressedDataSize, compressedWidth, compressedHeight,
                    compressedHasAlpha, false);
}

// YCoCg needs DXT5 whatever compressedHasAlpha says; the image's own alpha is not kept.
extern "C" int AutoYCoCgCompress(const u8* pUncompressedData, int uncompressedStride, int uncompressedDataSize,
                                 int uncompressedWidth, int uncompressedHeight, int uncompressedHasAlpha, u8* pCompressedData,
                                 int compressedDataSize, int compressedWidth, int compressedHeight, int compressedHasAlpha,
                                 int assumePremultipliedAlpha)
{
    return Compress(pUncompressedData, uncompressedStride, uncompressedDataSize, uncompressedWidth, uncompressedHeight,
                    uncompressedHasAlpha, pCompressedData, compressedDataSize, compressedWidth, compressedHeight, 1, true);
}

extern "C" int AutoDdsGetUncompressedDataSize(const u8* pCompressedData, int compressedDataSize, int* Width, int* Height, int withAlpha)
{
    int w, h, flags;
    if (!ReadDdsHeader(pCompressedData, compressedDataSize, &w, &h, &flags)) return 0;
    *Width = w;
    *Height = h;
    return w * h * (withAlpha ? 4 : 3);
}

static int Uncompress(const u8* pCompressedData, int compressedDataSize, u8* pUncompressedData, int uncompressedDataSize,
                      int uncompressedUseAlpha, bool ycocg)
{
    int w, h, flags;
    if (!ReadDdsHeader(pCompressedData, compressedDataSize, &w, &h, &flags)) return 0;
    u8* rgba = (u8*)malloc((size_t)w * h * 4);
    if (rgba == NULL) return 0;
    squish::DecompressImage(rgba, w, h, pCompressedData + DdsHeaderSize, flags);
    int n = FromRgba(rgba, w, h, uncompressedUseAlpha, pUncompressedData, uncompressedDataSize, ycocg);
    free(rgba);
    return n;
}

extern "C" int AutoDdsUncompress(const u8* pCompressedData, int compressedDataSize, u8* pUncompressedData, int uncompressedDataSize, int uncompressedUseAlpha)
{
    return Uncompress(pCompressedData, compressedDataSize, pUncompressedData, uncompressedDataSize, uncompressedUseAlpha, false);
}

extern "C" int AutoYCoCgUncompress(const u8* pCompressedData, int compressedDataSize, u8* pUncompressedData, int uncompressedDataSize, int uncompressedUseAlpha)
{
    return Uncompress(pCompressedData, compressedDataSize, pUncompressedData, uncompressedDataSize, uncompressedUseAlpha, true);
}

// ---------------------------------------------------------------- 32-bit bitmap: BMP, 54-byte header, BGRA rows bottom-up

static const int BmpHeaderSize = 54;

extern "C" int AutoDdsGetPbBmapDataSize(int width, int height)
{
    if (width <= 0 || height <= 0) return 0;
    return BmpHeaderSize + width * height * 4;
}

extern "C" int AutoDdsBuildPbBmap(const u8* pUncompressedData, int uncompressedStride, int uncompressedDataSize, int uncompressedHasAlpha,
                                  u8* pPbBmapData, int PbBmapDataSize, int Width, int Height)
{
    int size = AutoDdsGetPbBmapDataSize(Width, Height);
    if (size == 0 || PbBmapDataSize < size) return 0;
    u8* h = pPbBmapData;
    memset(h, 0, BmpHeaderSize);
    h[0] = 'B'; h[1] = 'M';
    Put32(h + 2, size);
    Put32(h + 10, BmpHeaderSize);
    Put32(h + 14, 40);
    Put32(h + 18, Width);
    Put32(h + 22, Height);
    h[26] = 1;   // planes
    h[28] = 32;  // bits per pixel
    Put32(h + 34, Width * Height * 4);
    Put32(h + 38, 2835);
    Put32(h + 42, 2835);
    int bpp = uncompressedHasAlpha ? 4 : 3;
    for (int y = 0; y < Height; y++)
        for (int x = 0; x < Width; x++)
        {
            long at = (long)y * uncompressedStride + (long)x * bpp;
            u8* d = h + BmpHeaderSize + ((long)(Height - 1 - y) * Width + x) * 4;
            for (int i = 0; i < 4; i++) d[i] = (i < bpp && at + i < uncompressedDataSize) ? pUncompressedData[at + i] : (i == 3 ? 255 : 0);
        }
    return size;
}

extern "C" int AutoDdsGetUncompressedDataSizeFromPbBmap(const u8* pPbBmapData, int PbBmapDataSize, int* Width, int* Height, int withAlpha)
{
    if (pPbBmapData == NULL || PbBmapDataSize < BmpHeaderSize || pPbBmapData[0] != 'B' || pPbBmapData[1] != 'M') return 0;
    int w = (int)Get32(pPbBmapData + 18), h = (int)Get32(pPbBmapData + 22);
    if (h < 0) h = -h;
    *Width = w;
    *Height = h;
    return w * h * (withAlpha ? 4 : 3);
}

// ---------------------------------------------------------------- SNP: 10-byte header, then Snappy data
// Header: format (1 byte), 0, width (4 bytes), height (4 bytes), little-endian. The unsnapped size is the
// Snappy data's own.

static const int SnpHeaderSize = 10;

extern "C" int AutoSnpGetSnappedDataSize(int unsnappedDataSize)
{
    if (unsnappedDataSize < 0) return 0;
    return SnpHeaderSize + (int)snappy_max_compressed_length((size_t)unsnappedDataSize);
}

extern "C" int AutoSnpSnap(const u8* pUnsnappedData, int unsnappedDataSize, u8 format, int width, int height,
                           u8* pSnappedData, int snappedDataSize, int* pSnappedSize)
{
    *pSnappedSize = 0;
    if (unsnappedDataSize < 0 || snappedDataSize < AutoSnpGetSnappedDataSize(unsnappedDataSize)) return 0;
    pSnappedData[0] = format;
    pSnappedData[1] = 0;
    Put32(pSnappedData + 2, width);
    Put32(pSnappedData + 6, height);
    size_t len = (size_t)(snappedDataSize - SnpHeaderSize);
    if (snappy_compress((const char*)pUnsnappedData, (size_t)unsnappedDataSize, (char*)pSnappedData + SnpHeaderSize, &len) != SNAPPY_OK) return 0;
    *pSnappedSize = SnpHeaderSize + (int)len;
    return *pSnappedSize;
}

extern "C" int AutoSnpAnalyzeSnappedData(const u8* pSnappedData, int snappedDataSize, u8* pFormat, int* pWidth, int* pHeight, int* pUnsnappedDataSize)
{
    size_t len = 0;
    if (pSnappedData == NULL || snappedDataSize < SnpHeaderSize ||
        snappy_uncompressed_length((const char*)pSnappedData + SnpHeaderSize, (size_t)(snappedDataSize - SnpHeaderSize), &len) != SNAPPY_OK)
        return 0;
    *pFormat = pSnappedData[0];
    *pWidth = (int)Get32(pSnappedData + 2);
    *pHeight = (int)Get32(pSnappedData + 6);
    *pUnsnappedDataSize = (int)len;
    return (int)len;
}

extern "C" int AutoSnpUnsnap(const u8* pSnappedData, int snappedDataSize, u8* pUnsnappedData, int* unsnappedDataSize)
{
    if (pSnappedData == NULL || snappedDataSize < SnpHeaderSize || *unsnappedDataSize < 0) return 0;
    size_t len = (size_t)*unsnappedDataSize;
    if (snappy_uncompress((const char*)pSnappedData + SnpHeaderSize, (size_t)(snappedDataSize - SnpHeaderSize), (char*)pUnsnappedData, &len) != SNAPPY_OK)
        return 0;
    *unsnappedDataSize = (int)len;
    return (int)len;
}
