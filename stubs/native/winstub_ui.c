/*
 * Stand-in for the Windows calls of the content-server client's dialogs (004 Talvato): user32
 * window calls, shell32 SHGetFileInfo and hhctrl.ocx HtmlHelpW, for Linux under Mono. Built with
 * winstub.c into libwinstub.so; the dllmap in the library's .dll.config points the DLL names here.
 * The dialogs are Mono windows, which these calls can't reach: as in winstub.c, there are no
 * Windows windows to enumerate, position or activate, and the shell has no icons.
 */
#include <spawn.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/types.h>

extern char **environ;

typedef int (*ENUMWINDOWSPROC)(intptr_t, intptr_t);

/* Enumerates the top-level windows: there are none, so the callback is never called. */
int EnumWindows(ENUMWINDOWSPROC fn, int param)
{
    (void)fn;
    (void)param;
    return 1;
}

intptr_t GetParent(void *wnd)
{
    (void)wnd;
    return 0;
}

void *GetForegroundWindow(void)
{
    return NULL;
}

int SetForegroundWindow(void *wnd)
{
    (void)wnd;
    return 0;
}

int AttachThreadInput(void *attach, void *attach_to, int on)
{
    (void)attach;
    (void)attach_to;
    (void)on;
    return 0;
}

int SetWindowPos(void *wnd, int after, int x, int y, int cx, int cy, unsigned int flags)
{
    (void)wnd;
    (void)after;
    (void)x;
    (void)y;
    (void)cx;
    (void)cy;
    (void)flags;
    return 0;
}

int ShowWindow(void *wnd, int cmd)
{
    (void)wnd;
    (void)cmd;
    return 0;
}

int DestroyIcon(void *icon)
{
    return icon != NULL;
}

/* SHFILEINFO as the callers lay it out: hIcon first, which stays 0 (no icon); 0 = failure. */
intptr_t SHGetFileInfo(const char *path, unsigned int attributes, void *info, unsigned int size, unsigned int flags)
{
    (void)path;
    (void)attributes;
    (void)flags;
    if (info && size > 0)
        memset(info, 0, size);
    return 0;
}

/* UTF-16 (Mono's Unicode marshalling) to UTF-8, for the BMP. */
static char *utf8_of(const uint16_t *s)
{
    size_t n = 0, i;
    char *out, *o;
    while (s[n])
        n++;
    out = o = malloc(n * 3 + 1);
    for (i = 0; i < n; i++) {
        unsigned c = s[i];
        if (c < 0x80)
            *o++ = (char)c;
        else if (c < 0x800)
            *o++ = (char)(0xC0 | c >> 6), *o++ = (char)(0x80 | (c & 0x3F));
        else
            *o++ = (char)(0xE0 | c >> 12), *o++ = (char)(0x80 | (c >> 6 & 0x3F)), *o++ = (char)(0x80 | (c & 0x3F));
    }
    *o = 0;
    return out;
}

/*
 * HH_DISPLAY_TOPIC (0) with "file.chm::/topic.htm": opens the help file (backslashes read as
 * slashes) in the desktop's viewer, xdg-open, and returns that process's id as the help window.
 * Returns 0 for other commands, a missing help file, or no viewer.
 */
intptr_t HtmlHelpW(void *caller, const uint16_t *file, unsigned int command, uintptr_t data)
{
    char *path, *sep, *c;
    struct stat st;
    pid_t pid = 0;
    (void)caller;
    (void)data;
    if (command != 0 || !file)
        return 0;
    path = utf8_of(file);
    for (c = path; *c; c++)
        if (*c == '\\')
            *c = '/';
    sep = strstr(path, "::");
    if (sep)
        *sep = 0;
    if (stat(path, &st) == 0 && S_ISREG(st.st_mode)) {
        char *argv[] = { "xdg-open", path, NULL };
        if (posix_spawnp(&pid, "xdg-open", NULL, NULL, argv, environ) != 0)
            pid = 0;
    }
    free(path);
    return pid;
}
