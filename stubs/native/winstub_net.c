/*
 * Stand-in for wininet's cookie store (InternetSetCookie, InternetGetCookie), for Linux under Mono.
 * Built with winstub.c into libwinstub.so; the dllmap in a library's .dll.config points wininet
 * here. As with wininet, the store is the process's own: the browser stand-in (stubs/AxSHDocVw)
 * puts in the cookies a page sets, and the program reads those for an URL. Strings arrive as UTF-8
 * (Mono's Ansi marshalling); sizes count characters, with the terminating NUL.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

struct cookie { char *host, *path, *name, *value; struct cookie *next; };
static struct cookie *cookies;

/* The host (lower case) and the path ("/" if none) of an URL. */
static void split_url(const char *url, char *host, size_t hn, char *path, size_t pn)
{
    const char *h = strstr(url, "://"), *p, *e;
    size_t n;
    h = h ? h + 3 : url;
    p = strchr(h, '/');
    e = h + strcspn(h, ":/?#");
    n = (size_t)(e - h) < hn - 1 ? (size_t)(e - h) : hn - 1;
    for (size_t i = 0; i < n; i++)
        host[i] = (char)tolower((unsigned char)h[i]);
    host[n] = 0;
    n = p ? strcspn(p, "?#") : 0;
    if (n == 0 || n >= pn)
        strcpy(path, "/");
    else {
        memcpy(path, p, n);
        path[n] = 0;
    }
}

static char *dup_range(const char *b, const char *e)
{
    char *s;
    while (b < e && isspace((unsigned char)*b))
        b++;
    while (e > b && isspace((unsigned char)e[-1]))
        e--;
    s = malloc((size_t)(e - b) + 1);
    memcpy(s, b, (size_t)(e - b));
    s[e - b] = 0;
    return s;
}

/* data is "name=value[; path=/p; ...]", or just the value when name is given. */
int InternetSetCookie(const char *url, const char *name, const char *data)
{
    char host[256], path[1024];
    const char *semi = strchr(data, ';'), *end = semi ? semi : data + strlen(data), *eq;
    struct cookie *c;
    char *n, *v;

    split_url(url, host, sizeof host, path, sizeof path);
    eq = name ? NULL : memchr(data, '=', (size_t)(end - data));
    if (!name && !eq)
        return 0;
    n = name ? strdup(name) : dup_range(data, eq);
    v = dup_range(name ? data : eq + 1, end);
    for (const char *a = semi; a; a = strchr(a + 1, ';')) {
        const char *b = a + 1;
        while (isspace((unsigned char)*b))
            b++;
        if (strncasecmp(b, "path=", 5) == 0) {
            size_t l = strcspn(b + 5, ";");
            if (l > 0 && l < sizeof path) {
                memcpy(path, b + 5, l);
                path[l] = 0;
            }
        }
    }
    for (c = cookies; c; c = c->next)
        if (!strcmp(c->host, host) && !strcmp(c->path, path) && !strcmp(c->name, n))
            break;
    if (!c) {
        c = calloc(1, sizeof *c);
        c->host = strdup(host);
        c->path = strdup(path);
        c->name = n;
        c->next = cookies;
        cookies = c;
    } else {
        free(n);
        free(c->value);
    }
    c->value = v;
    return 1;
}

/* "n1=v1; n2=v2" of the cookies for url (only name's, if given). With data NULL, or size too
 * small, *size gets the size needed; no cookie gives FALSE. */
int InternetGetCookie(const char *url, const char *name, char *data, unsigned int *size)
{
    char host[256], path[1024], *out;
    size_t len = 0, cap = 1;
    struct cookie *c;

    split_url(url, host, sizeof host, path, sizeof path);
    for (c = cookies; c; c = c->next)
        cap += strlen(c->name) + strlen(c->value) + 3;
    out = calloc(cap, 1);
    for (c = cookies; c; c = c->next) {
        size_t hl = strlen(host), cl = strlen(c->host);
        int host_ok = !strcmp(host, c->host) || (hl > cl && host[hl - cl - 1] == '.' && !strcmp(host + hl - cl, c->host));
        if (!host_ok || strncmp(path, c->path, strlen(c->path)) || (name && strcmp(name, c->name)))
            continue;
        len += (size_t)sprintf(out + len, "%s%s=%s", len ? "; " : "", c->name, c->value);
    }
    if (len == 0) {
        free(out);
        return 0;
    }
    if (!data || *size < len + 1) {
        *size = (unsigned int)(len + 1);
        free(out);
        return data == NULL;
    }
    memcpy(data, out, len + 1);
    *size = (unsigned int)len;
    free(out);
    return 1;
}
