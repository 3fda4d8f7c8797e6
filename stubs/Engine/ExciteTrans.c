/* Stand-in for the translation engine library the add-ins import as "ExciteTrans"
 * (libExciteTrans.so). Each function the add-ins' Declare and DllImport lines name forwards its
 * call, by name, to the managed engine (stubs/Engine, ExciteEngine.Engine), which hands itself
 * over through ExciteRegister before an add-in starts. Unregistered, every call fails with -1. */
typedef int (*engine_call)(const char *name, int hWnd, const char *a, const char *b,
                           const char *c, int n1, int n2);
static engine_call engine;

void ExciteRegister(engine_call call) { engine = call; }

static int forward(const char *name, int hWnd, const char *a, const char *b, const char *c,
                   int n1, int n2)
{
    return engine ? engine(name, hWnd, a, b, c, n1, n2) : -1;
}

int JSWordClipTrans(int hWnd, char *pszFn, int bmRet, int nComm) { return forward("JSWordClipTrans", hWnd, pszFn, 0, 0, bmRet, nComm); }
int JSWordClipTransClip(int hWnd, char *pszFn, int bmRet, int nComm) { return forward("JSWordClipTransClip", hWnd, pszFn, 0, 0, bmRet, nComm); }
int JSWordStart(void) { return forward("JSWordStart", 0, 0, 0, 0, 0, 0); }
int JSWordEnd(void) { return forward("JSWordEnd", 0, 0, 0, 0, 0, 0); }
int JSWordAppInitial(int hWnd, char *pszFn, int nArg, int nComm) { return forward("JSWordAppInitial", hWnd, pszFn, 0, 0, nArg, nComm); }
int JSWordClose(char *pszFn) { return forward("JSWordClose", 0, pszFn, 0, 0, 0, 0); }
int JSWordClipErase(void) { return forward("JSWordClipErase", 0, 0, 0, 0, 0, 0); }
int JSWordKjdllState(int hWnd, char *pszFn, char *pszMode, char *pszKind, int nArg) { return forward("JSWordKjdllState", hWnd, pszFn, pszMode, pszKind, nArg, 0); }
int JSWordGoExciteTransSite(int hWnd, int nComm) { return forward("JSWordGoExciteTransSite", hWnd, 0, 0, 0, nComm, 0); }
int JSWordCallExciteTransHelp(int hWnd, int nComm) { return forward("JSWordCallExciteTransHelp", hWnd, 0, 0, 0, nComm, 0); }
int JSWordExciteLang(int hWnd, int nComm) { return forward("JSWordExciteLang", hWnd, 0, 0, 0, nComm, 0); }
int JSWordCallVersionDlg(int hWnd) { return forward("JSWordCallVersionDlg", hWnd, 0, 0, 0, 0, 0); }
int JSWordCallStateDlg(int hWnd, int nComm) { return forward("JSWordCallStateDlg", hWnd, 0, 0, 0, nComm, 0); }
int JSWordCallTransRemains(void) { return forward("JSWordCallTransRemains", 0, 0, 0, 0, 0, 0); }

/* Declared by the add-ins but called by none of them: exported so that every name resolves. */
void *JSGetTransResult(int hWnd, int bmRet) { return 0; }
int JSWordGetImageToClip(char *pszDir, char *pszFn) { return 0; }
int JSWordCallTrnsBegin(int hWnd, int nComm) { return 0; }
