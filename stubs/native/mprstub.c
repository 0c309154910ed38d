/*
 * Stand-in for mpr.dll WNetGetUniversalNameW (MascotLib MascotDaemon.vb, UNCPath), done on
 * Linux: a path on a mounted SMB share (mount source //server/share) gets its universal name
 * //server/share/rest; any other path is local, answered ERROR_NOT_CONNECTED so UNCPath keeps it.
 * The path comes in UTF-16 (the DllImport's CharSet.Unicode); the names go out in UTF-8, as
 * UNCPath reads them with Marshal.PtrToStringAuto, which is UTF-8 under Mono on Linux.
 */
#include <mntent.h>
#include <stdio.h>
#include <string.h>
#include <stdint.h>

#define NO_ERROR 0
#define ERROR_MORE_DATA 234
#define ERROR_NOT_CONNECTED 2250
#define UNIVERSAL_NAME_INFO_LEVEL 1

uint32_t WNetGetUniversalNameW(const uint16_t *s, uint32_t level, void *buf, uint32_t *size) {
    char path[4096], conn[4096] = "", rest[4096] = "", unc[8192];
    size_t k = 0, best = 0;
    for (; *s && k < sizeof path - 5; s++) {           /* UTF-16 to UTF-8 */
        uint32_t c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000) c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        if (c < 0x80) path[k++] = c;
        else if (c < 0x800) { path[k++] = 0xC0 | c >> 6; path[k++] = 0x80 | (c & 63); }
        else if (c < 0x10000) { path[k++] = 0xE0 | c >> 12; path[k++] = 0x80 | (c >> 6 & 63); path[k++] = 0x80 | (c & 63); }
        else { path[k++] = 0xF0 | c >> 18; path[k++] = 0x80 | (c >> 12 & 63); path[k++] = 0x80 | (c >> 6 & 63); path[k++] = 0x80 | (c & 63); }
    }
    path[k] = 0;
    FILE *f = setmntent("/proc/self/mounts", "r");
    struct mntent *m;
    while (f && (m = getmntent(f))) {                  /* the deepest SMB mount holding the path */
        size_t n = strlen(m->mnt_dir);
        if (strncmp(m->mnt_fsname, "//", 2) || strncmp(path, m->mnt_dir, n) || (path[n] && path[n] != '/') || n <= best) continue;
        best = n;
        snprintf(conn, sizeof conn, "%s", m->mnt_fsname);
        snprintf(rest, sizeof rest, "%s", path + n);
    }
    if (f) endmntent(f);
    if (!best) return ERROR_NOT_CONNECTED;
    snprintf(unc, sizeof unc, "%s%s", conn, rest);
    /* UNIVERSAL_NAME_INFO {lpUniversalName} or REMOTE_NAME_INFO {lpUniversalName, lpConnectionName, lpRemainingPath} */
    size_t np = level == UNIVERSAL_NAME_INFO_LEVEL ? 1 : 3;
    size_t need = np * sizeof(void *) + strlen(unc) + 1 + (np == 3 ? strlen(conn) + strlen(rest) + 2 : 0);
    if (*size < need) { *size = need; return ERROR_MORE_DATA; }
    char **ptrs = buf, *o = (char *)(ptrs + np);
    ptrs[0] = strcpy(o, unc);
    if (np == 3) { ptrs[1] = strcpy(o += strlen(unc) + 1, conn); ptrs[2] = strcpy(o + strlen(conn) + 1, rest); }
    return NO_ERROR;
}
