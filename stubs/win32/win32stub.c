/*
 * Stand-in for the parts of Windows' comdlg32 and user32 that OBTARIX.CommonDialogs calls
 * (Win32Native.vb), for machines without Windows. It is not a dialog on screen: it keeps a model
 * of an Explorer-style Open/Save dialog (the dialog window, the hook's child window and the
 * controls FileDialogEx looks up by id and class name, each with a rectangle and a text), runs
 * the hook's messages in the order Windows sends them, and takes what the user would type into
 * the "File name" box from a text file: COMDLG_ANSWERS names it, and each dialog takes its next
 * line. No variable, no file, no line left or an empty line is Cancel.
 * Loaded through the dllmap in OBTARIX.CommonDialogs.dll.config.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>
#include <malloc.h>
#include <sys/stat.h>

typedef intptr_t (*HOOKPROC)(void *hwnd, int msg, intptr_t wparam, intptr_t lparam);
typedef int (*ENUMPROC)(void *hwnd, int lparam);

/* Laid out as Win32Native.OPENFILENAME. */
typedef struct {
    int lStructSize; void *hwndOwner; void *hInstance; const char *lpstrFilter;
    char *lpstrCustomFilter; int nMaxCustFilter; int nFilterIndex; char *lpstrFile;
    int nMaxFile; char *lpstrFileTitle; int nMaxFileTitle; const char *lpstrInitialDir;
    const char *lpstrTitle; int flags; short nFileOffset; short nFileExtension;
    const char *lpstrDefExt; int lCustData; HOOKPROC lpfnHook; const char *lpTemplateName;
    int pvReserved; int dwReserved; int flagsEx;
} OPENFILENAME;

typedef struct { void *hwndFrom; int idFrom; int code; } NMHDR;
typedef struct { NMHDR hdr; OPENFILENAME *lpOFN; char *pszFile; } OFNOTIFY;
typedef struct { int left, top, right, bottom; } RECT;
typedef struct { int x, y; } POINT;

#define OFN_ALLOWMULTISELECT 0x200
#define OFN_PATHMUSTEXIST 0x800
#define OFN_FILEMUSTEXIST 0x1000
#define OFN_ENABLEHOOK 0x20
#define WM_DESTROY 0x2
#define WM_SIZE 0x5
#define WM_NOTIFY 0x4E
#define WM_INITDIALOG 0x110
#define CDN_INITDONE (-601)
#define CDN_SELCHANGE (-602)
#define CDN_FOLDERCHANGE (-603)
#define CDM_GETFOLDERPATH 1126

#define MAXWND 64
#define HBASE 0x40000000
#define DESKTOP ((void *)(intptr_t)(HBASE - 1))

/* A window of the model: rect is in its parent's client coordinates (the client area is the
   whole window). A window that SetParent hands in keeps its own handle. */
typedef struct { void *handle; void *parent; int id; const char *cls; char text[1024]; RECT rc; } WND;

static WND wnds[MAXWND];
static int nwnd;
static WND *filebox;   /* the "File name" box, 1148 */
static HOOKPROC hookproc;  /* while a dialog runs with a hook */
static char folder[4096];

static WND *find(void *h)
{
    for (int i = 0; i < nwnd; i++)
        if (wnds[i].handle == h) return &wnds[i];
    return NULL;
}

static WND *add(void *h, void *parent, int id, const char *cls, const char *text, int x, int y, int w, int hgt)
{
    WND *wn = &wnds[nwnd++];
    wn->handle = h ? h : (void *)(intptr_t)(HBASE + nwnd);
    wn->parent = parent; wn->id = id; wn->cls = cls;
    snprintf(wn->text, sizeof wn->text, "%s", text);
    wn->rc = (RECT){x, y, x + w, y + hgt};
    return wn;
}

/* Screen position of a window's client origin. */
static POINT origin(void *h)
{
    POINT p = {0, 0};
    for (WND *wn = find(h); wn; wn = find(wn->parent)) {
        p.x += wn->rc.left; p.y += wn->rc.top;
    }
    return p;
}

static void build(int save, void *owner)
{
    nwnd = 0;
    WND *dlg = add(NULL, owner, 0, "#32770", save ? "Save As" : "Open", 100, 100, 563, 419);
    void *d = dlg->handle;
    add(NULL, d, 0, "#32770", "", 0, 0, 0, 0);                         /* the hook's child */
    add(NULL, d, 1091, "Static", save ? "Save &in:" : "Look &in:", 8, 12, 72, 16);
    add(NULL, d, 1137, "ComboBox", "", 84, 8, 300, 22);
    add(NULL, d, 1088, "ToolbarWindow32", "", 390, 6, 160, 26);
    add(NULL, d, 1184, "ToolbarWindow32", "", 8, 40, 88, 280);
    add(NULL, d, 1120, "ListBox", "", 104, 40, 448, 260);
    add(NULL, d, 1121, "SHELLDLL_DefView", "", 104, 40, 448, 260);
    add(NULL, d, 1090, "Static", "File &name:", 104, 314, 80, 16);
    filebox = add(NULL, d, 1148, "ComboBoxEx32", "", 190, 310, 260, 22);
    add(NULL, d, 1089, "Static", "Files of &type:", 104, 344, 80, 16);
    add(NULL, d, 1136, "ComboBox", "", 190, 340, 260, 22);
    add(NULL, d, 1040, "Button", "Open as &read-only", 190, 368, 200, 16);
    add(NULL, d, 1, "Button", save ? "&Save" : "&Open", 466, 310, 86, 24);
    add(NULL, d, 2, "Button", "Cancel", 466, 340, 86, 24);
    add(NULL, d, 1038, "Button", "&Help", 466, 370, 86, 24);
}

/* Copies text into a caller's buffer of max bytes. A buffer from malloc (Mono marshals strings
   and StringBuilders so) is never written past its real size, whatever max says. */
static int copyout(char *buf, int max, const char *text)
{
    int n = (int)strlen(text);
    if (!buf || max <= 0) return n;
    size_t room = malloc_usable_size(buf);
    if (room > 0 && (size_t)max > room) max = (int)room;
    if (n > max - 1) n = max - 1;
    memcpy(buf, text, n);
    buf[n] = 0;
    return n;
}

void *GetDesktopWindow(void) { return DESKTOP; }

int MoveWindow(void *h, int x, int y, int w, int hgt, int repaint)
{
    WND *wn = find(h);
    if (!wn) return 0;
    wn->rc = (RECT){x, y, x + w, y + hgt};
    /* The dialog's hook child is sized with the dialog and told so. */
    if (wn == &wnds[0] && hookproc) hookproc(wnds[1].handle, WM_SIZE, 0, (intptr_t)((hgt << 16) | (w & 0xFFFF)));
    return 1;
}

int EnumChildWindows(void *parent, ENUMPROC proc, int lparam)
{
    for (int i = 0; i < nwnd; i++) {
        int child = wnds[i].parent == parent;
        for (WND *p = find(wnds[i].parent); !child && p; p = find(p->parent))
            child = p->parent == parent;
        if (child && wnds[i].handle != parent && !proc(wnds[i].handle, lparam)) break;
    }
    return 1;
}

void *GetDlgItem(void *dlg, int id)
{
    for (int i = 0; i < nwnd; i++)
        if (wnds[i].parent == dlg && wnds[i].id == id && id != 0) return wnds[i].handle;
    return NULL;
}

int GetDlgCtrlID(void *h)
{
    WND *wn = find(h);
    return wn ? wn->id : 0;
}

int GetDlgItemText(void *dlg, int id, char *buf, int max)
{
    WND *wn = find(GetDlgItem(dlg, id));
    return wn ? copyout(buf, max, wn->text) : copyout(buf, max, "");
}

int SetDlgItemText(void *dlg, int id, const char *text)
{
    WND *wn = find(GetDlgItem(dlg, id));
    if (!wn) return 0;
    snprintf(wn->text, sizeof wn->text, "%s", text ? text : "");
    return 1;
}

int GetClassName(void *h, char *buf, int max)
{
    WND *wn = find(h);
    return wn ? copyout(buf, max, wn->cls) : 0;
}

int GetWindowRect(void *h, RECT *rc)
{
    if (h == DESKTOP) { *rc = (RECT){0, 0, 1280, 1024}; return 1; }
    WND *wn = find(h);
    if (!wn) return 0;
    POINT o = origin(wn->parent);
    *rc = (RECT){wn->rc.left + o.x, wn->rc.top + o.y, wn->rc.right + o.x, wn->rc.bottom + o.y};
    return 1;
}

int ScreenToClient(void *h, POINT *p)
{
    if (h != DESKTOP && !find(h)) return 0;
    POINT o = origin(h);
    p->x -= o.x; p->y -= o.y;
    return 1;
}

int ClientToScreen(void *h, POINT *p)
{
    if (h != DESKTOP && !find(h)) return 0;
    POINT o = origin(h);
    p->x += o.x; p->y += o.y;
    return 1;
}

void *GetParent(void *h)
{
    WND *wn = find(h);
    return wn ? wn->parent : NULL;
}

/* A window of the program's put into the dialog joins the model, so it can be moved and found. */
int SetParent(void *child, void *parent)
{
    WND *wn = find(child);
    if (!wn) {
        if (nwnd == MAXWND) return 0;
        wn = add(child, parent, 0, "WindowsForms10.Window", "", 0, 0, 0, 0);
    }
    wn->parent = parent;
    return 1;
}

int SendMessage(void *h, int msg, int wparam, char *lparam)
{
    if (msg != CDM_GETFOLDERPATH || !find(h)) return 0;
    return copyout(lparam, wparam, folder) + 1;
}

/* The next line of the answers file; the count starts again when the variable names another. */
static int next_answer(char *line, size_t size)
{
    static char lastpath[4096];
    static int taken;
    const char *path = getenv("COMDLG_ANSWERS");
    if (!path || !*path) return 0;
    if (strcmp(path, lastpath) != 0) {
        snprintf(lastpath, sizeof lastpath, "%s", path);
        taken = 0;
    }
    FILE *f = fopen(path, "r");
    if (!f) return 0;
    int n = 0, found = 0;
    while (fgets(line, (int)size, f))
        if (n++ == taken) { found = 1; break; }
    fclose(f);
    if (!found) return 0;
    taken++;
    line[strcspn(line, "\r\n")] = 0;
    return line[0] != 0;
}

static void notify(OPENFILENAME *ofn, void *hook, int code)
{
    OFNOTIFY n = {{wnds[0].handle, 0, code}, ofn, ofn->lpstrFile};
    ofn->lpfnHook(hook, WM_NOTIFY, 0, (intptr_t)&n);
}

static int exists(const char *path, int dir)
{
    struct stat st;
    return stat(path, &st) == 0 && (!dir || S_ISDIR(st.st_mode));
}

/* Splits the typed text into names: several quoted names with multi-selection, else one. */
static int split(char *typed, int multi, char *names[], int max)
{
    int n = 0;
    if (multi && typed[0] == '"') {
        for (char *p = strtok(typed, "\""); p && n < max; p = strtok(NULL, "\""))
            if (strspn(p, " ") != strlen(p)) names[n++] = p;
        return n;
    }
    names[n++] = typed;
    return n;
}

static int run(OPENFILENAME *ofn, int save)
{
    int hooked = (ofn->flags & OFN_ENABLEHOOK) && ofn->lpfnHook;
    char typed[4096], shown[4096], full[8][4096];
    char *names[8];
    build(save, ofn->hwndOwner);
    if (ofn->lpstrInitialDir && *ofn->lpstrInitialDir)
        snprintf(folder, sizeof folder, "%s", ofn->lpstrInitialDir);
    else if (!getcwd(folder, sizeof folder))
        folder[0] = 0;
    if (ofn->lpstrFile) snprintf(filebox->text, sizeof filebox->text, "%s", ofn->lpstrFile);
    void *hook = wnds[1].handle;
    hookproc = hooked ? ofn->lpfnHook : NULL;
    if (hooked) {
        ofn->lpfnHook(hook, WM_INITDIALOG, 0, (intptr_t)ofn);
        notify(ofn, hook, CDN_INITDONE);
        notify(ofn, hook, CDN_FOLDERCHANGE);
    }
    int ok = next_answer(typed, sizeof typed);
    int n = ok ? split(typed, ofn->flags & OFN_ALLOWMULTISELECT, names, 8) : 0;
    ok = n > 0;
    for (int i = 0; ok && i < n; i++) {
        if (names[i][0] == '/') snprintf(full[i], sizeof full[i], "%s", names[i]);
        else snprintf(full[i], sizeof full[i], "%s/%s", folder, names[i]);
        char *base = strrchr(full[i], '/');
        if (ofn->lpstrDefExt && *ofn->lpstrDefExt && !strchr(base, '.'))
            strncat(full[i], ".", sizeof full[i] - strlen(full[i]) - 1),
            strncat(full[i], ofn->lpstrDefExt, sizeof full[i] - strlen(full[i]) - 1);
    }
    if (ok) {
        /* The dialog moves to the (first) file's folder and shows the names there. */
        char *slash = strrchr(full[0], '/');
        snprintf(folder, sizeof folder, "%.*s", slash == full[0] ? 1 : (int)(slash - full[0]), full[0]);
        if (n == 1) snprintf(shown, sizeof shown, "%s", slash + 1);
        else {
            shown[0] = 0;
            for (int i = 0; i < n; i++) {
                size_t l = strlen(shown);
                snprintf(shown + l, sizeof shown - l, "%s\"%s\"", i ? " " : "", strrchr(full[i], '/') + 1);
            }
        }
        snprintf(filebox->text, sizeof filebox->text, "%s", shown);
        if (hooked) notify(ofn, hook, CDN_SELCHANGE);
        for (int i = 0; i < n; i++) {
            if ((ofn->flags & OFN_FILEMUSTEXIST) && !exists(full[i], 0)) ok = 0;
            if ((ofn->flags & OFN_PATHMUSTEXIST) && !exists(folder, 1)) ok = 0;
        }
    }
    if (ok) {
        /* One file: its path. Several: the folder, then each name, each ending in NUL, then NUL. */
        char out[8192];
        size_t len;
        if (n == 1) {
            len = (size_t)snprintf(out, sizeof out, "%s", full[0]) + 1;
        } else {
            len = (size_t)snprintf(out, sizeof out, "%s", folder) + 1;
            for (int i = 0; i < n && len < sizeof out - 512; i++)
                len += (size_t)snprintf(out + len, sizeof out - len, "%s", strrchr(full[i], '/') + 1) + 1;
        }
        out[len++] = 0;
        if (!ofn->lpstrFile || (int)len > ofn->nMaxFile) ok = 0;
        else {
            memcpy(ofn->lpstrFile, out, len);
            ofn->nFileOffset = (short)(strrchr(full[0], '/') + 1 - full[0]);
        }
    }
    if (hooked) ofn->lpfnHook(hook, WM_DESTROY, 0, 0);
    hookproc = NULL;
    return ok;
}

int GetOpenFileName(OPENFILENAME *ofn) { return run(ofn, 0); }
int GetSaveFileName(OPENFILENAME *ofn) { return run(ofn, 1); }
