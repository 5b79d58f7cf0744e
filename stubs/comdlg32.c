/* Stand-in for Windows' comdlg32 Save As dialog (GetSaveFileNameA). There is no dialog here: it
 * calls the caller's hook with WM_INITDIALOG, as the real dialog does once its controls exist,
 * then answers OK with the suggested name in the initial folder (the default extension added
 * when the name has none), as a user accepting the suggestion would. Like the real dialog, it
 * opens in the home folder when the initial folder does not exist ("\" is a separator there). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define WM_INITDIALOG 0x110
#define DIALOG_HWND 1

typedef int (*hook_proc)(int hwnd, int msg, int wparam, int lparam);

/* OPENFILENAME as the program declares it: Integers, ANSI string pointers and the hook. */
typedef struct {
    int lStructSize, hwndOwner, hInstance;
    char *lpstrFilter, *lpstrCustomFilter;
    int nMaxCustFilter, nFilterIndex;
    char *lpstrFile;
    int nMaxFile;
    char *lpstrFileTitle;
    int nMaxFileTitle;
    char *lpstrInitialDir, *lpstrTitle;
    int flags;
    short nFileOffset, nFileExtension;
    char *lpstrDefExt;
    int lCustData;
    hook_proc lpfnHook;
    int lpTemplateName, pvReserved, dwReserved, FlagsEx;
} OPENFILENAMEA;

static int extended_error;

static int folder_exists(const char *dir)
{
    char path[4096], *p;
    struct stat st;
    snprintf(path, sizeof path, "%s", dir);
    for (p = path; *p; p++)
        if (*p == '\\') *p = '/';
    return *path && stat(path, &st) == 0 && S_ISDIR(st.st_mode);
}

int GetSaveFileNameA(OPENFILENAMEA *ofn)
{
    char path[4096];
    const char *name, *dir, *base;
    int n;
    if (!ofn || ofn->lStructSize != (int)sizeof *ofn) {
        extended_error = 1; /* CDERR_STRUCTSIZE */
        return 0;
    }
    if (ofn->lpfnHook) ofn->lpfnHook(DIALOG_HWND, WM_INITDIALOG, 0, 0);
    name = ofn->lpstrFile ? ofn->lpstrFile : "";
    dir = ofn->lpstrInitialDir ? ofn->lpstrInitialDir : "";
    if (!folder_exists(dir) && getenv("HOME")) dir = getenv("HOME");
    if (strchr(name, '/') || !*dir)
        n = snprintf(path, sizeof path, "%s", name);
    else
        n = snprintf(path, sizeof path, "%s/%s", dir, name);
    base = strrchr(path, '/') ? strrchr(path, '/') + 1 : path;
    if (ofn->lpstrDefExt && *ofn->lpstrDefExt && !strchr(base, '.'))
        n += snprintf(path + n, sizeof path - (size_t)n, ".%s", ofn->lpstrDefExt);
    if (n >= ofn->nMaxFile) {
        extended_error = 0x3003; /* FNERR_BUFFERTOOSMALL */
        return 0;
    }
    strcpy(ofn->lpstrFile, path);
    ofn->nFileOffset = (short)(base - path);
    return 1;
}

int CommDlgExtendedError(void)
{
    return extended_error;
}
