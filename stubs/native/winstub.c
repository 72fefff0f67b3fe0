/*
 * Stand-in for the Windows DLL calls that the programs make (kernel32, user32), for Linux under
 * Mono. Built by the build into libwinstub.so beside each program; the dllmap in the program's
 * .config points the Windows DLL names here. Strings arrive as UTF-8 (Mono's Ansi marshalling).
 */
#include <ctype.h>
#include <errno.h>
#include <signal.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/types.h>

/* A Windows path as the programs pass it: backslashes become slashes. */
static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    return p;
}

static char *read_all(const char *path, long *len)
{
    char *p = unix_path(path), *buf = NULL;
    FILE *f = fopen(p, "rb");
    free(p);
    *len = 0;
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    *len = ftell(f);
    fseek(f, 0, SEEK_SET);
    buf = malloc(*len + 1);
    *len = (long)fread(buf, 1, *len, f);
    buf[*len] = 0;
    fclose(f);
    return buf;
}

/* Trimmed copy of [b, e) into out (size n). */
static void trim_copy(const char *b, const char *e, char *out, size_t n)
{
    while (b < e && isspace((unsigned char)*b))
        b++;
    while (e > b && isspace((unsigned char)e[-1]))
        e--;
    if ((size_t)(e - b) >= n)
        e = b + n - 1;
    memcpy(out, b, e - b);
    out[e - b] = 0;
}

/*
 * Walks the lines of an ini text. For the line holding key in section app, sets *line/*end to
 * it; else, where the section exists, *line points after its last line. Returns 2 for the key
 * found, 1 for the section only, 0 for neither.
 */
static int find_key(const char *text, const char *app, const char *key, const char **line, const char **end)
{
    const char *p = text;
    int in = 0, found = 0;
    char name[512];
    while (*p) {
        const char *e = strchr(p, '\n');
        const char *next = e ? e + 1 : p + strlen(p);
        const char *s = p;
        while (s < next && (*s == ' ' || *s == '\t'))
            s++;
        if (*s == '[') {
            const char *c = memchr(s, ']', next - s);
            if (c) {
                trim_copy(s + 1, c, name, sizeof name);
                in = strcasecmp(name, app) == 0;
                if (in)
                    found = 1, *line = next;
            }
        } else if (in) {
            const char *eq = memchr(s, '=', next - s);
            if (eq) {
                trim_copy(s, eq, name, sizeof name);
                if (strcasecmp(name, key) == 0) {
                    *line = p;
                    *end = next;
                    return 2;
                }
            }
            if (s < next && *s != '\r' && *s != '\n')
                *line = next;
        }
        p = next;
    }
    return found;
}

int GetPrivateProfileString(const char *app, const char *key, const char *def, char *out, int size, const char *file)
{
    long len;
    char *text = read_all(file, &len);
    const char *line = NULL, *end = NULL;
    char value[4096];
    if (size <= 0)
        return 0;
    snprintf(value, sizeof value, "%s", def ? def : "");
    if (text && app && key && find_key(text, app, key, &line, &end) == 2) {
        const char *eq = strchr(line, '=');
        trim_copy(eq + 1, end, value, sizeof value);
    }
    free(text);
    snprintf(out, size, "%s", value);
    return (int)strlen(out);
}

int WritePrivateProfileString(const char *app, const char *key, const char *value, const char *file)
{
    long len;
    char *text = read_all(file, &len), *path;
    const char *line = NULL, *end = NULL, *nl;
    FILE *f;
    int where;
    if (!app || !key)
        return 0;
    if (!text)
        text = strdup("");
    nl = strstr(text, "\r\n") || !*text ? "\r\n" : "\n";
    where = find_key(text, app, key, &line, &end);
    path = unix_path(file);
    f = fopen(path, "wb");
    free(path);
    if (!f) {
        free(text);
        return 0;
    }
    if (where == 2) {
        fwrite(text, 1, line - text, f);
        if (value)
            fprintf(f, "%s=%s%s", key, value, nl);
        fputs(end, f);
    } else if (where == 1) {
        fwrite(text, 1, line - text, f);
        if (line > text && line[-1] != '\n')
            fputs(nl, f);
        if (value)
            fprintf(f, "%s=%s%s", key, value, nl);
        fputs(line, f);
    } else {
        fputs(text, f);
        if (len > 0 && text[len - 1] != '\n')
            fputs(nl, f);
        if (value)
            fprintf(f, "[%s]%s%s=%s%s", app, nl, key, value, nl);
    }
    fclose(f);
    free(text);
    return 1;
}

/* A process handle here is the process id; ids that name no process, 0 and negatives fail. */
void *OpenProcess(int access, int inherit, unsigned int pid)
{
    (void)access;
    (void)inherit;
    if (pid <= 0 || pid > INT32_MAX)
        return NULL;
    if (kill((pid_t)pid, 0) != 0 && errno == ESRCH)
        return NULL;
    return (void *)(intptr_t)pid;
}

int TerminateProcess(void *proc, unsigned int code)
{
    intptr_t pid = (intptr_t)proc;
    (void)code;
    if (pid <= 0 || pid > INT32_MAX)
        return 0;
    return kill((pid_t)pid, SIGKILL) == 0;
}

int64_t CloseHandle(void *handle)
{
    return handle != NULL;
}

/* No process of this machine has Windows windows: enumeration finds none, lookups fail. */
typedef int (*WNDENUMPROC)(void *, void *);

int EnumThreadWindows(unsigned int thread, WNDENUMPROC fn, void *param)
{
    (void)thread;
    (void)fn;
    (void)param;
    return 0;
}

int GetWindowText(void *wnd, char *out, int size)
{
    (void)wnd;
    if (out && size > 0)
        out[0] = 0;
    return 0;
}

int RealGetWindowClass(void *wnd, char *out, int size)
{
    return GetWindowText(wnd, out, size);
}

int IsWindowVisible(void *wnd)
{
    (void)wnd;
    return 0;
}

int IsWindow(void *wnd)
{
    (void)wnd;
    return 0;
}

intptr_t SendMessage(void *wnd, int msg, intptr_t wparam, intptr_t lparam)
{
    (void)wnd;
    (void)msg;
    (void)wparam;
    (void)lparam;
    return 0;
}

void *FindWindow(const char *cls, const char *name)
{
    (void)cls;
    (void)name;
    return NULL;
}

unsigned int GetWindowThreadProcessId(void *wnd, unsigned int *pid)
{
    (void)wnd;
    if (pid)
        *pid = 0;
    return 0;
}
