/* Stand-in for the native half of the setup program 001_Marshalling: the Win32 (USER32, KERNEL32,
 * PSAPI), MFC and C runtime functions its DllImport("Windows") lines name and its code calls.
 * Windows live in memory: a window object (CWnd and its dialogs) keeps its window handle at +32;
 * a dialog's items are made on first use, each with a check state and an enabled state. Showing
 * and hiding, and message boxes, are written to the terminal. Processes are those in /proc. */
#define _GNU_SOURCE
#include <ctype.h>
#include <dirent.h>
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>
#include <unistd.h>

struct wnd {
    char obj[32]; struct wnd *hwnd;   /* an item is its own CWnd: its handle at +32 is itself */
    void *owner;                       /* the window object whose handle this is */
    int id, check, enabled, visible, show;
    struct wnd *items, *next;
};
#define HWND_OF(obj) (*(struct wnd **)((char *)(obj) + 32))
static struct wnd *dialogs;

/* CDialog::CreateIndirect by template ID: the ID comes as a pointer whose high word is zero. */
int CreateDialogFromTemplate(void *dlg, const char *tmpl, void *parent)
{
    struct wnd *w = calloc(1, sizeof *w);
    w->hwnd = w; w->owner = dlg; w->id = (int)(intptr_t)tmpl; w->enabled = 1;
    w->next = dialogs; dialogs = w;
    HWND_OF(dlg) = w;
    return 1;
}

int DestroyWnd(void *obj)
{
    struct wnd *w = HWND_OF(obj), **p, *i;
    if (!w) return 0;
    for (p = &dialogs; *p; p = &(*p)->next)
        if (*p == w) { *p = w->next; break; }
    while ((i = w->items)) w->items = i->next, free(i);
    free(w);
    HWND_OF(obj) = 0;
    return 1;
}

void DestroyDialog(void *dlg) { DestroyWnd(dlg); }

struct wnd *GetDialogItem(void *dlg, int id)
{
    struct wnd *w = HWND_OF(dlg), *i;
    if (!w) return 0;
    for (i = w->items; i; i = i->next)
        if (i->id == id) return i;
    i = calloc(1, sizeof *i);
    i->hwnd = i; i->owner = i; i->id = id; i->enabled = i->visible = 1;
    i->next = w->items; w->items = i;
    return i;
}

/* Returns nonzero when the window was disabled before, as Win32 does. */
int EnableWindow(struct wnd *h, int enable)
{
    int was = !h->enabled;
    h->enabled = enable != 0;
    return was;
}

int EnableWnd(void *wnd, int enable) { return EnableWindow(HWND_OF(wnd), enable); }
int IsWndEnabled(void *wnd) { return HWND_OF(wnd)->enabled; }
unsigned GetButtonCheck(void *dlg, int id) { return GetDialogItem(dlg, id)->check; }
void SetButtonCheck(void *dlg, int id, unsigned check) { GetDialogItem(dlg, id)->check = check; }

/* BM_CLICK on an enabled check box toggles it; other messages have no handler here. */
int SendMessageA(struct wnd *h, unsigned msg, unsigned wParam, int lParam)
{
    if (msg == 0xF5 && h->enabled) h->check = !h->check;
    return 0;
}

/* ShowWindow sends WM_SHOWWINDOW: the request waits for the handler's Default() call. */
int ShowWnd(void *wnd, int nCmdShow)
{
    struct wnd *w = HWND_OF(wnd);
    w->show = nCmdShow != 0;
    return w->visible;
}

int CallDefaultHandler(void *wnd)
{
    struct wnd *w = HWND_OF(wnd);
    w->visible = w->show;
    printf("[dialog %d %s]\n", w->id, w->visible ? "shown" : "hidden");
    fflush(stdout);
    return 0;
}

/* CWnd::OnCommand: the stand-in's message maps hold no command handlers. */
int BaseOnCommand(void *wnd, unsigned wParam, int lParam) { return 0; }

/* CDialog::OnOK/OnCancel: EndDialog hides the dialog. */
void BaseCloseDialog(void *dlg)
{
    ShowWnd(dlg, 0);
    CallDefaultHandler(dlg);
}

void *WindowFromHandle(struct wnd *h) { return h ? h->owner : 0; }

int WindowMessageBox(void *wnd, const char *text, const char *caption, unsigned type)
{
    printf("[%s] %s\n", caption ? caption : "Setup", text);
    fflush(stdout);
    return 1; /* IDOK */
}

/* Nothing waits to be painted on the terminal. */
int UpdateWindow(struct wnd *h) { return h != 0; }

/* Windows 9x would say platform 1; this machine is of the NT line (2). */
int GetVersionExA(unsigned *info)
{
    info[4] = 2;
    return 1;
}

static void *theApp;
void *ConstructWinApp(void *app, const char *name) { return theApp = app; }
void DestroyWinApp(void *app) { if (theApp == app) theApp = 0; }

unsigned GetTickCount(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return (unsigned)(t.tv_sec * 1000 + t.tv_nsec / 1000000);
}

void Sleep(unsigned ms) { usleep(ms * 1000u); }

int CopyFileA(const char *from, const char *to, int failIfExists)
{
    char buf[65536];
    size_t n;
    FILE *in, *out;
    if (failIfExists && access(to, F_OK) == 0) return 0;
    if (!(in = fopen(from, "rb"))) return 0;
    if (!(out = fopen(to, "wb"))) { fclose(in); return 0; }
    while ((n = fread(buf, 1, sizeof buf, in)) > 0) fwrite(buf, 1, n, out);
    fclose(in);
    return fclose(out) == 0;
}

int DeleteFileA(const char *name) { return unlink(name) == 0; }
int lstrcmpiA(const char *a, const char *b) { return strcasecmp(a, b); }

/* The C runtime's exit processing short of ending the process: flush every stream. */
void _cexit(void) { fflush(0); }

static uintptr_t cookie;
void *_encode_pointer(void *p)
{
    if (!cookie) cookie = ((uintptr_t)getpid() << 16) ^ (uintptr_t)GetTickCount() ^ 0x5a5a5a5a;
    return (void *)((uintptr_t)p ^ cookie);
}
void *_decode_pointer(void *p) { return _encode_pointer(p); }

/* CString: the four-byte slot holds an index into this table, 0 being the empty string. */
static char *strings[1024];
void *CopyConstructString(int *slot, const int *source)
{
    int i = 0;
    if (strings[*source])
        for (i = 1; i < 1024 && strings[i]; i++) ;
    if (i == 1024) abort();
    if (i) strings[i] = strdup(strings[*source]);
    *slot = i;
    return slot;
}
void DestroyString(int *slot) { free(strings[*slot]); strings[*slot] = 0; *slot = 0; }
int GetStringLength(const int *slot) { return strings[*slot] ? (int)strlen(strings[*slot]) : 0; }
char GetCharAt(const int *slot, int i) { return strings[*slot][i]; }

/* Processes: the numeric entries of /proc but ended ones (zombies, state Z); a process's name is
 * its /proc/<pid>/comm. */
static int running(const char *pid)
{
    char path[64], stat[512], *p;
    FILE *f;
    snprintf(path, sizeof path, "/proc/%s/stat", pid);
    if (!(f = fopen(path, "r"))) return 0;
    p = fgets(stat, sizeof stat, f) ? strrchr(stat, ')') : 0;
    fclose(f);
    return p && p[1] == ' ' && p[2] != 'Z';
}

static int list_processes(unsigned *pids, int max)
{
    DIR *d = opendir("/proc");
    struct dirent *e;
    int n = 0;
    if (!d) return 0;
    while ((e = readdir(d)) && n < max)
        if (isdigit((unsigned char)e->d_name[0]) && running(e->d_name)) pids[n++] = (unsigned)atoi(e->d_name);
    closedir(d);
    return n;
}

static int process_name(unsigned pid, char *name, unsigned size)
{
    char path[64];
    FILE *f;
    snprintf(path, sizeof path, "/proc/%u/comm", pid);
    *name = 0;
    if (!(f = fopen(path, "r"))) return 0;
    if (!fgets(name, (int)size, f)) *name = 0;
    fclose(f);
    name[strcspn(name, "\n")] = 0;
    return (int)strlen(name);
}

/* Kernel objects: a process handle (n == 0) or a process snapshot. */
struct kobj { unsigned pid; int n, pos; unsigned pids[4096]; };

int CloseHandle(struct kobj *h) { free(h); return h != 0; }

/* The 9x path: the helper library is this library, found by GetProcAddress. */
void *LoadLibraryA(const char *name)
{
    Dl_info i;
    dladdr((void *)LoadLibraryA, &i);
    return dlopen(i.dli_fname, RTLD_NOW);
}
int FreeLibrary(void *lib) { return dlclose(lib) == 0; }
void *GetProcAddress(void *lib, const char *name) { return dlsym(lib, name); }

typedef struct {
    unsigned dwSize, cntUsage, th32ProcessID; uintptr_t th32DefaultHeapID;
    unsigned th32ModuleID, cntThreads, th32ParentProcessID; int pcPriClassBase;
    unsigned dwFlags; char szExeFile[260];
} PROCESSENTRY32;

struct kobj *CreateToolhelp32Snapshot(unsigned flags, unsigned pid)
{
    struct kobj *s = calloc(1, sizeof *s);
    s->n = list_processes(s->pids, 4096);
    return s;
}

int Process32Next(struct kobj *s, PROCESSENTRY32 *pe)
{
    if (s->pos == s->n) return 0;
    pe->th32ProcessID = s->pids[s->pos++];
    process_name(pe->th32ProcessID, pe->szExeFile, sizeof pe->szExeFile);
    return 1;
}

int Process32First(struct kobj *s, PROCESSENTRY32 *pe) { s->pos = 0; return Process32Next(s, pe); }

/* The NT path (PSAPI). */
int EnumProcesses(unsigned *pids, unsigned cb, unsigned *needed)
{
    *needed = (unsigned)list_processes(pids, (int)(cb / sizeof *pids)) * sizeof *pids;
    return 1;
}

struct kobj *OpenProcess(unsigned rights, int inherit, unsigned pid)
{
    char path[32];
    struct kobj *h;
    snprintf(path, sizeof path, "/proc/%u", pid);
    if (access(path, F_OK)) return 0;
    h = calloc(1, sizeof *h);
    h->pid = pid;
    return h;
}

unsigned GetModuleBaseNameA(struct kobj *h, void *module, char *name, unsigned size)
{
    return (unsigned)process_name(h->pid, name, size);
}
