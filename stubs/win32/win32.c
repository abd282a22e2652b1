/*
 * Stand-in for the Windows DLLs (kernel32, user32, gdi32, advapi32) that KSP calls through
 * Declare/DllImport (z0api.vb, z0file.vb, z0form.vb). Windows is the host that can't be had
 * under Mono on Linux: this library exports the called functions under their Windows names,
 * mapped by the <dllmap> entries of KSP.dll.config, and does their work on this system.
 * INI files are UTF-8, as Mono's VB runtime reads and writes text files; Mono hands strings over
 * as UTF-8 too, so they are read and written as they are.
 */
#include <ctype.h>
#include <dlfcn.h>
#include <errno.h>
#include <fcntl.h>
#include <semaphore.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_FILE_EXISTS 80
#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 258
#define WAIT_FAILED 0xFFFFFFFF
#define WM_KEYDOWN 0x100
#define WM_KEYUP 0x101
#define KEYEVENTF_KEYUP 2
#define MAX_HANDLES 256

static __thread unsigned int last_error;

/* ---------- paths and text ---------- */

/*
 * Mono passes a Declare's String as a UTF-8 buffer and, after the call, reads back as many bytes
 * as the string had characters (VBByRefStr). Strings only read here are turned into one byte a
 * character, so that read-back holds whole characters; the caller's copy is not used after.
 */
static void keep_for_copy_back(const char *text)
{
    unsigned char *src = (unsigned char *)text, *dst = (unsigned char *)text;
    if (!text)
        return;
    for (; *src; src++)
        if (*src < 0x80)
            *dst++ = *src;
        else if ((*src & 0xC0) != 0x80)
            *dst++ = '?';
    *dst = 0;
}

/* the longest start of text, up to max bytes, that does not split a UTF-8 character */
static size_t utf8_cut(const char *text, size_t len, size_t max)
{
    if (len <= max)
        return len;
    while (max > 0 && ((unsigned char)text[max] & 0xC0) == 0x80)
        max--;
    return max;
}

/* "\" separators of the Windows paths become "/" */
static char *unix_path(const char *path)
{
    char *p = strdup(path ? path : ""), *c;
    for (c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    return p;
}

static char *read_ini(const char *file)
{
    char *path = unix_path(file), *data;
    FILE *f = fopen(path, "rb");
    long size;
    free(path);
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    size = ftell(f);
    fseek(f, 0, SEEK_SET);
    data = malloc(size + 1);
    size = fread(data, 1, size, f);
    fclose(f);
    data[size] = 0;
    return data;
}

static int write_ini(const char *file, const char *text)
{
    char *path = unix_path(file);
    FILE *f = fopen(path, "wb");
    free(path);
    if (!f)
        return 0;
    fwrite(text, 1, strlen(text), f);
    fclose(f);
    return 1;
}

/* trimmed [start,end) of a line equals name, ignoring case */
static int same_name(const char *start, const char *end, const char *name)
{
    while (start < end && isspace((unsigned char)*start))
        start++;
    while (end > start && isspace((unsigned char)end[-1]))
        end--;
    return (size_t)(end - start) == strlen(name) && strncasecmp(start, name, end - start) == 0;
}

/*
 * Finds key in section. On success *value/*vlen give the trimmed value and *line/*lend the key's
 * line; *secend is where the section's lines end (NULL when the section is absent).
 */
static int find_key(const char *text, const char *section, const char *key, const char **value,
                    size_t *vlen, const char **line, const char **lend, const char **secend)
{
    const char *p = text, *e, *eq, *v, *ve;
    int in = 0;
    *secend = NULL;
    while (*p) {
        e = p + strcspn(p, "\n");
        ve = e;
        if (ve > p && ve[-1] == '\r')
            ve--;
        v = p;
        while (v < ve && isspace((unsigned char)*v))
            v++;
        if (*v == '[') {
            const char *close = memchr(v, ']', ve - v);
            if (in)
                return 0;
            in = close && same_name(v + 1, close, section);
            if (in)
                *secend = *e ? e + 1 : e;
        } else if (in && *v != ';' && v < ve) {
            eq = memchr(v, '=', ve - v);
            if (eq && same_name(v, eq, key)) {
                v = eq + 1;
                while (v < ve && isspace((unsigned char)*v))
                    v++;
                while (ve > v && isspace((unsigned char)ve[-1]))
                    ve--;
                *value = v;
                *vlen = ve - v;
                *line = p;
                *lend = *e ? e + 1 : e;
                return 1;
            }
            *secend = *e ? e + 1 : e;
        }
        p = *e ? e + 1 : e;
    }
    return 0;
}

/* ---------- kernel32 ---------- */

unsigned int GetLastError(void) { return last_error; }

static unsigned int profile_string(const char *app, const char *key, const char *def,
                                   char *buf, unsigned int size, const char *file)
{
    char *text = read_ini(file);
    const char *value = def ? def : "", *line, *lend, *secend;
    size_t len;
    if (size == 0)
        return 0;
    len = strlen(value);
    if (text && app && key && find_key(text, app, key, &value, &len, &line, &lend, &secend))
        last_error = 0;
    else
        last_error = ERROR_FILE_NOT_FOUND;
    len = utf8_cut(value, len, size - 1);
    memcpy(buf, value, len);
    buf[len] = 0;
    free(text);
    return len;
}

unsigned int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                                      char *buf, unsigned int size, const char *file)
{
    unsigned int len = profile_string(app, key, def, buf, size, file);
    keep_for_copy_back(app);
    keep_for_copy_back(key);
    keep_for_copy_back(def);
    keep_for_copy_back(file);
    return len;
}

unsigned int GetPrivateProfileIntA(const char *app, const char *key, int def, const char *file)
{
    char value[64];
    unsigned int len = profile_string(app, key, "", value, sizeof value, file);
    keep_for_copy_back(app);
    keep_for_copy_back(key);
    keep_for_copy_back(file);
    return len ? (unsigned int)strtol(value, NULL, 10) : (unsigned int)def;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    char *text = read_ini(file), *out;
    const char *v, *line, *lend, *secend;
    size_t vlen, size;
    int ok;
    if (!app || !key || !value) {
        free(text);
        return 0;
    }
    if (!text)
        text = strdup("");
    size = strlen(text) + strlen(app) + strlen(key) + strlen(value) + 16;
    out = malloc(size);
    if (find_key(text, app, key, &v, &vlen, &line, &lend, &secend))
        snprintf(out, size, "%.*s%s=%s\r\n%s", (int)(line - text), text, key, value, lend);
    else if (secend)
        snprintf(out, size, "%.*s%s=%s\r\n%s", (int)(secend - text), text, key, value, secend);
    else
        snprintf(out, size, "%s%s[%s]\r\n%s=%s\r\n", text,
                 (*text && text[strlen(text) - 1] != '\n') ? "\r\n" : "", app, key, value);
    ok = write_ini(file, out);
    free(out);
    free(text);
    keep_for_copy_back(app);
    keep_for_copy_back(key);
    keep_for_copy_back(value);
    keep_for_copy_back(file);
    return ok;
}

unsigned int GetCurrentDirectoryA(unsigned int size, char *buf)
{
    char cwd[4096];
    size_t len;
    if (!getcwd(cwd, sizeof cwd))
        return 0;
    len = utf8_cut(cwd, strlen(cwd), size - 1);
    cwd[len] = 0;
    if (len + 1 > size)
        return len + 1;
    memcpy(buf, cwd, len + 1);
    return len;
}

int SetCurrentDirectoryA(const char *dir)
{
    char *path = unix_path(dir);
    int ok = chdir(path) == 0;
    free(path);
    keep_for_copy_back(dir);
    last_error = ok ? 0 : ERROR_FILE_NOT_FOUND;
    return ok;
}

/* the folder named by WINDIR, else /etc */
unsigned int GetWindowsDirectoryA(char *buf, unsigned int size)
{
    const char *dir = getenv("WINDIR");
    size_t len;
    if (!dir || !*dir)
        dir = "/etc";
    len = strlen(dir);
    if (len + 1 > size)
        return len + 1;
    memcpy(buf, dir, len + 1);
    return len;
}

int GetComputerNameA(char *buf, unsigned int *size)
{
    char name[256];
    size_t len;
    if (gethostname(name, sizeof name) != 0)
        return 0;
    name[sizeof name - 1] = 0;
    len = strlen(name);
    if (len + 1 > *size) {
        *size = len + 1;
        last_error = 111; /* ERROR_BUFFER_OVERFLOW */
        return 0;
    }
    memcpy(buf, name, len + 1);
    *size = len;
    return 1;
}

void Sleep(unsigned int ms) { usleep((useconds_t)ms * 1000); }

int CopyFileA(const char *from, const char *to, int fail_if_exists)
{
    char *src = unix_path(from), *dst = unix_path(to), block[65536];
    FILE *in = fopen(src, "rb"), *out = NULL;
    size_t n;
    int ok = 0;
    if (!in)
        last_error = ERROR_FILE_NOT_FOUND;
    else if (fail_if_exists && access(dst, F_OK) == 0)
        last_error = ERROR_FILE_EXISTS;
    else if (!(out = fopen(dst, "wb")))
        last_error = ERROR_FILE_NOT_FOUND;
    else {
        while ((n = fread(block, 1, sizeof block, in)) > 0)
            fwrite(block, 1, n, out);
        ok = 1;
    }
    if (in)
        fclose(in);
    if (out)
        ok = (fclose(out) == 0) && ok;
    free(src);
    free(dst);
    keep_for_copy_back(from);
    keep_for_copy_back(to);
    if (!ok)
        errno = last_error; /* the runtime keeps errno as the last DLL error */
    return ok;
}

/* named events, shared between processes: a POSIX named semaphore holds 1 while signalled */
static sem_t *events[MAX_HANDLES];
static char *event_names[MAX_HANDLES];

static int new_handle(sem_t *sem, const char *sname)
{
    int i;
    for (i = 1; i < MAX_HANDLES; i++)
        if (!events[i]) {
            events[i] = sem;
            event_names[i] = strdup(sname);
            return i;
        }
    sem_close(sem);
    return 0;
}

/* sname receives the semaphore's name (256 bytes) */
static sem_t *open_event(const char *name, int create, int initial, char *sname)
{
    char *c;
    sem_t *sem;
    snprintf(sname, 256, "/ksp_event_%s", name ? name : "");
    for (c = sname + 1; *c; c++)
        if (*c == '/')
            *c = '_';
    sem = sem_open(sname, create ? O_CREAT : 0, 0666, initial ? 1 : 0);
    if (sem == SEM_FAILED) {
        last_error = ERROR_FILE_NOT_FOUND;
        return NULL;
    }
    return sem;
}

int CreateEventA(void *attributes, int manual_reset, int initial_state, const char *name)
{
    char sname[256];
    sem_t *sem = open_event(name, 1, initial_state, sname);
    keep_for_copy_back(name);
    return sem ? new_handle(sem, sname) : 0;
}

int OpenEventA(unsigned int access, int inherit, const char *name)
{
    char sname[256];
    sem_t *sem = open_event(name, 0, 0, sname);
    keep_for_copy_back(name);
    return sem ? new_handle(sem, sname) : 0;
}

int SetEvent(int handle)
{
    int value;
    if (handle <= 0 || handle >= MAX_HANDLES || !events[handle]) {
        last_error = ERROR_INVALID_HANDLE;
        return 0;
    }
    if (sem_getvalue(events[handle], &value) == 0 && value == 0)
        sem_post(events[handle]);
    return 1;
}

unsigned int WaitForSingleObject(int handle, unsigned int ms)
{
    struct timespec until;
    int rc;
    if (handle <= 0 || handle >= MAX_HANDLES || !events[handle]) {
        last_error = ERROR_INVALID_HANDLE;
        return WAIT_FAILED;
    }
    if (ms == 0xFFFFFFFF) {
        rc = sem_wait(events[handle]);
    } else {
        clock_gettime(CLOCK_REALTIME, &until);
        until.tv_sec += ms / 1000;
        until.tv_nsec += (long)(ms % 1000) * 1000000;
        if (until.tv_nsec >= 1000000000) {
            until.tv_sec++;
            until.tv_nsec -= 1000000000;
        }
        rc = sem_timedwait(events[handle], &until);
    }
    if (rc != 0)
        return errno == ETIMEDOUT ? WAIT_TIMEOUT : WAIT_FAILED;
    /* manual reset: the event stays signalled for the other waiters */
    sem_post(events[handle]);
    return WAIT_OBJECT_0;
}

int CloseHandle(int handle)
{
    int i, last = 1;
    if (handle <= 0 || handle >= MAX_HANDLES || !events[handle]) {
        last_error = ERROR_INVALID_HANDLE;
        return 0;
    }
    for (i = 1; i < MAX_HANDLES; i++)
        if (i != handle && event_names[i] && strcmp(event_names[i], event_names[handle]) == 0)
            last = 0;
    /* as on Windows, a named event goes with the last handle to it (here: in this process) */
    if (last)
        sem_unlink(event_names[handle]);
    sem_close(events[handle]);
    free(event_names[handle]);
    events[handle] = NULL;
    event_names[handle] = NULL;
    return 1;
}

/* ---------- user32: into the Windows Forms message queue of this process ---------- */

static void *mono_method(const char *name, int params)
{
    void *(*image_loaded)(const char *) = dlsym(RTLD_DEFAULT, "mono_image_loaded");
    void *(*class_from_name)(void *, const char *, const char *) = dlsym(RTLD_DEFAULT, "mono_class_from_name");
    void *(*method_from_name)(void *, const char *, int) = dlsym(RTLD_DEFAULT, "mono_class_get_method_from_name");
    void *image, *klass;
    if (!image_loaded || !class_from_name || !method_from_name)
        return NULL;
    image = image_loaded("System.Windows.Forms");
    klass = image ? class_from_name(image, "System.Windows.Forms", "XplatUI") : NULL;
    return klass ? method_from_name(klass, name, params) : NULL;
}

static void *mono_call(void *method, void **args)
{
    void *(*root_domain)(void) = dlsym(RTLD_DEFAULT, "mono_get_root_domain");
    void *(*thread_attach)(void *) = dlsym(RTLD_DEFAULT, "mono_thread_attach");
    void *(*runtime_invoke)(void *, void *, void **, void **) = dlsym(RTLD_DEFAULT, "mono_runtime_invoke");
    void *(*unbox)(void *) = dlsym(RTLD_DEFAULT, "mono_object_unbox");
    void *exc = NULL, *ret;
    if (!method || !root_domain || !thread_attach || !runtime_invoke || !unbox)
        return NULL;
    thread_attach(root_domain());
    ret = runtime_invoke(method, NULL, args, &exc);
    return (exc || !ret) ? NULL : unbox(ret);
}

static int post_message(intptr_t hwnd, int msg, intptr_t wparam, intptr_t lparam)
{
    static void *method;
    void *args[4] = {&hwnd, &msg, &wparam, &lparam};
    unsigned char *ok;
    if (!method)
        method = mono_method("PostMessage", 4);
    ok = mono_call(method, args);
    return ok ? *ok : 0;
}

int PostMessageA(int hwnd, int msg, int wparam, int lparam)
{
    return post_message(hwnd, msg, wparam, lparam);
}

void keybd_event(unsigned char vk, unsigned char scan, unsigned int flags, unsigned int extra)
{
    static void *get_focus;
    intptr_t *focus;
    if (!get_focus)
        get_focus = mono_method("GetFocus", 0);
    focus = mono_call(get_focus, NULL);
    if (focus && *focus)
        post_message(*focus, (flags & KEYEVENTF_KEYUP) ? WM_KEYUP : WM_KEYDOWN, vk, 0);
}

/* ---------- gdi32: libgdiplus copies between its own graphics handles ---------- */

int BitBlt(void *dest, int x, int y, int width, int height, void *src, int xsrc, int ysrc, unsigned int rop)
{
    static int (*gdip_bitblt)(void *, int, int, int, int, void *, int, int, unsigned int);
    if (!gdip_bitblt) {
        void *lib = dlopen("libgdiplus.so.0", RTLD_LAZY | RTLD_NOLOAD);
        if (!lib)
            lib = dlopen("libgdiplus.so", RTLD_LAZY | RTLD_NOLOAD);
        gdip_bitblt = lib ? dlsym(lib, "BitBlt") : NULL;
    }
    if (!gdip_bitblt || !dest || !src)
        return 0;
    return gdip_bitblt(dest, x, y, width, height, src, xsrc, ysrc, rop);
}

/* ---------- advapi32: there is no registry here ---------- */

int RegQueryValueA(int key, const char *subkey, char *value, int *size)
{
    return ERROR_FILE_NOT_FOUND;
}
