/* Stand-in for Windows' wininet.dll, as far as APKit's FTP jobs use it (bmFitsFTP.vb):
 * InternetOpenA, InternetConnectA, FtpSetCurrentDirectoryA, FtpGetFileA, FtpPutFileA and
 * InternetCloseHandle, with the signatures of its Declares. The FTP work is done by libcurl:
 * passive mode and binary transfers; the directory set by FtpSetCurrentDirectory applies to the
 * transfers after it; local paths are read as Windows reads them (backslashes are separators).
 * Handles are small positive numbers; 0 means failure, as in WinINet.
 * Built as libwininet.so, the name Mono loads for "wininet.dll". */
#include <curl/curl.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAX_HANDLES 64

typedef struct {
    int used;
    int session;          /* 1 for an FTP session, 0 for the InternetOpen handle */
    char base[512];       /* ftp://host:port/ */
    char userpwd[256];
    char cwd[512];        /* path below the login directory, ending in / or empty */
} handle_t;

static handle_t handles[MAX_HANDLES];

static int new_handle(void)
{
    for (int i = 1; i < MAX_HANDLES; i++)
        if (!handles[i].used) {
            memset(&handles[i], 0, sizeof handles[i]);
            handles[i].used = 1;
            return i;
        }
    return 0;
}

static handle_t *session(int h)
{
    return (h > 0 && h < MAX_HANDLES && handles[h].used && handles[h].session) ? &handles[h] : NULL;
}

static void windows_path(char *out, size_t size, const char *path)
{
    snprintf(out, size, "%s", path ? path : "");
    for (char *p = out; *p; p++)
        if (*p == '\\') *p = '/';
}

/* Runs one request on a session's URL (base + cwd + name); returns 1 when the server answered OK. */
static int request(handle_t *s, const char *name, FILE *download, FILE *upload, int nobody)
{
    char url[1200];
    snprintf(url, sizeof url, "%s%s%s", s->base, s->cwd, name);
    CURL *curl = curl_easy_init();
    if (!curl) return 0;
    curl_easy_setopt(curl, CURLOPT_URL, url);
    curl_easy_setopt(curl, CURLOPT_USERPWD, s->userpwd);
    curl_easy_setopt(curl, CURLOPT_FTP_USE_EPSV, 0L);
    curl_easy_setopt(curl, CURLOPT_CONNECTTIMEOUT, 10L);
    if (nobody) curl_easy_setopt(curl, CURLOPT_NOBODY, 1L);
    if (download) curl_easy_setopt(curl, CURLOPT_WRITEDATA, download);
    if (upload) {
        curl_easy_setopt(curl, CURLOPT_UPLOAD, 1L);
        curl_easy_setopt(curl, CURLOPT_READDATA, upload);
    }
    CURLcode rc = curl_easy_perform(curl);
    curl_easy_cleanup(curl);
    return rc == CURLE_OK;
}

int InternetOpenA(const char *agent, int access_type, const char *proxy, const char *bypass, int flags)
{
    (void)agent; (void)access_type; (void)proxy; (void)bypass; (void)flags;
    curl_global_init(CURL_GLOBAL_DEFAULT);
    return new_handle();
}

/* Logs in at once, as WinINet does for FTP, so a refused login gives 0. */
int InternetConnectA(int internet, const char *server, int port, const char *user, const char *password,
                     int service, int flags, int context)
{
    (void)flags; (void)context;
    if (internet <= 0 || internet >= MAX_HANDLES || !handles[internet].used || service != 1) return 0;
    int h = new_handle();
    if (!h) return 0;
    handle_t *s = &handles[h];
    s->session = 1;
    snprintf(s->base, sizeof s->base, "ftp://%s:%d/", server, port ? port : 21);
    snprintf(s->userpwd, sizeof s->userpwd, "%s:%s", user ? user : "anonymous", password ? password : "");
    if (!request(s, "", NULL, NULL, 1)) {
        s->used = 0;
        return 0;
    }
    return h;
}

int FtpSetCurrentDirectoryA(int h, const char *directory)
{
    handle_t *s = session(h);
    if (!s || !directory) return 0;
    char cwd[512];
    windows_path(cwd, sizeof cwd, directory);
    size_t n = strlen(cwd);
    if (n && cwd[n - 1] != '/') strncat(cwd, "/", sizeof cwd - n - 1);
    char old[512];
    strcpy(old, s->cwd);
    if (cwd[0] == '/') snprintf(s->cwd, sizeof s->cwd, "%s", cwd + 1);
    else strncat(s->cwd, cwd, sizeof s->cwd - strlen(s->cwd) - 1);
    if (!request(s, "", NULL, NULL, 1)) {
        strcpy(s->cwd, old);
        return 0;
    }
    return 1;
}

int FtpGetFileA(int h, const char *remote, const char *local, int fail_if_exists, int attributes, int flags, int context)
{
    (void)attributes; (void)flags; (void)context;
    handle_t *s = session(h);
    if (!s || !remote || !local) return 0;
    char path[1024];
    windows_path(path, sizeof path, local);
    if (fail_if_exists) {
        FILE *f = fopen(path, "rb");
        if (f) { fclose(f); return 0; }
    }
    FILE *f = fopen(path, "wb");
    if (!f) return 0;
    int ok = request(s, remote, f, NULL, 0);
    fclose(f);
    if (!ok) remove(path);
    return ok;
}

int FtpPutFileA(int h, const char *local, const char *remote, int flags, int context)
{
    (void)flags; (void)context;
    handle_t *s = session(h);
    if (!s || !local || !remote) return 0;
    char path[1024];
    windows_path(path, sizeof path, local);
    FILE *f = fopen(path, "rb");
    if (!f) return 0;
    int ok = request(s, remote, NULL, f, 0);
    fclose(f);
    return ok;
}

int InternetCloseHandle(int h)
{
    if (h <= 0 || h >= MAX_HANDLES || !handles[h].used) return 0;
    handles[h].used = 0;
    return 1;
}
