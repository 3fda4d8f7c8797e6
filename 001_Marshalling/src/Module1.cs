/*
 * Binds a C++ dialog application to native string, window, registry, file and runtime entry
 * points, and supplies the managed glue around them. The dialog helpers read native object fields
 * at fixed byte offsets (the window handle at 32, a tick stamp at 116, an icon at 356) and forward
 * to the imported routines. HandleDialogCommand keeps three groups of check boxes in step before
 * calling base command handling. The runtime half keeps a shared load count, stores a stage
 * message in a GCHandle before each startup step so a failure can name its stage, and runs exit
 * callbacks once behind an Interlocked guard. _initatexit_m and _initatexit_app_domain call
 * EnsureHandle before allocating their 32-slot exit lists, and DecrementLockDepth frees the lock
 * object when the depth returns to 0.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.ConstrainedExecution;
using System.Security;
using System.Threading;
using Native.Marshalling;

internal unsafe partial class Module1
{
    /// <summary>
    /// Set to 1 by the Interlocked.Exchange in OnProcessExit, so only the first armed exit
    /// notification after a reset runs the callbacks; ResetExitFlag puts it back to 0.
    /// FixedAddressValueType keeps this and the fields below at one address for the program's
    /// lifetime, so native code may keep pointers to them.
    /// </summary>
    [FixedAddressValueType]
    internal static int exitGuard;

    /// <summary>
    /// Progress marker for unloading; ResetUnloadProgress returns it to Uninitialized, as the
    /// matching reset methods do for the other Progress.State fields.
    /// </summary>
    [FixedAddressValueType]
    internal static CrtImplementationDetails.Progress.State unloadProgress;

    [FixedAddressValueType]
    internal static bool startupComplete;

    [FixedAddressValueType]
    internal static CrtImplementationDetails.Progress.State registerProgress;

    /// <summary>
    /// Gate for OnProcessExit: while this is 0 the handler returns at once, without touching
    /// exitGuard or loadCount.
    /// </summary>
    [FixedAddressValueType]
    internal static int unloadEventArmed;

    [FixedAddressValueType]
    internal static CrtImplementationDetails.Progress.State appDomainProgress;

    [FixedAddressValueType]
    internal static CrtImplementationDetails.Progress.State unloadEventsProgress;

    /// <summary>
    /// Capacity of the app-domain exit list in slots; _initatexit_app_domain sets 32 to match its
    /// 128-byte block of 4-byte entries.
    /// </summary>
    [FixedAddressValueType]
    internal static uint __exit_list_size_app_domain;

    /// <summary>
    /// Holds the list start in the form returned by _encode_pointer, so it must go through
    /// _decode_pointer before it is dereferenced.
    /// </summary>
    [FixedAddressValueType]
    internal static void* __onexitbegin_app_domain;

    /// <summary>
    /// Equals the begin pointer right after initialization, which is how an empty list is
    /// represented.
    /// </summary>
    [FixedAddressValueType]
    internal static void* __onexitend_app_domain;

    /// <summary>
    /// Raw GCHandle value for the lock object; GetLockHandle returns null while this is null and
    /// otherwise rebuilds a GCHandle from it. EnsureHandle clears it before SetLockObject runs.
    /// </summary>
    [FixedAddressValueType]
    internal static void* gcHandleCookie;

    /// <summary>
    /// Number of EnsureHandle calls not yet matched by DecrementLockDepth; the lock object is freed
    /// when it falls back to exactly 0.
    /// </summary>
    [FixedAddressValueType]
    internal static int lockDepth;

    /// <summary>
    /// Declared Unmanaged with no DllImport, so its body is native code in this image; STAThread
    /// puts the thread that runs it into a single-threaded COM apartment.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged|MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    [STAThread]
    public static extern uint _WinMainCRTStartup();

    /// <summary>
    /// ThisCall imports take the native object pointer as their first argument, passed as the
    /// hidden this. SetLastError makes the marshaler save the thread's Win32 error after each call,
    /// readable through Marshal.GetLastWin32Error.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int ReplaceInString(CString * p0, sbyte * p1, sbyte * p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int FindInString(CString * p0, sbyte * p1, int p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CString * MidString(CString * p0, CString * p1, int p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CString * MidString(CString * p0, CString * p1, int p2, int p3);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CString * RightString(CString * p0, CString * p1, int p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int CompareString(CString * p0, sbyte * p1);

    /// <summary>
    /// Milliseconds since system start as a 32-bit value; both wait methods compare their stored
    /// stamp against it.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern uint GetTickCount();

    /// <summary>
    /// Cdecl imports leave stack cleanup to the caller, unlike the StdCall imports such as
    /// GetTickCount, where the callee pops its own arguments.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void delete(void * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void * AllocateMemory(uint p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int GetFileStatus(sbyte * p0, CFileStatus * p1);

    /// <summary>
    /// ANSI registry functions: strings are passed as null-terminated sbyte buffers, and each
    /// returns a Win32 error code, 0 meaning success, rather than raising a managed exception.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int RegDeleteValueA(HKEY__ * p0, sbyte * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int RegDeleteKeyA(HKEY__ * p0, sbyte * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int RegEnumKeyExA(HKEY__ * p0, uint p1, sbyte * p2, uint * p3, uint * p4, sbyte * p5, uint * p6, _FILETIME * p7);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int RegSetValueExA(HKEY__ * p0, sbyte * p1, uint p2, uint p3, byte * p4, uint p5);

    /// <summary>
    /// Writes the created or opened key through the HKEY__** argument; that key stays open until
    /// RegCloseKey is called on it, as does a key from RegOpenKeyExA.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int RegCreateKeyExA(HKEY__ * p0, sbyte * p1, uint p2, sbyte * p3, uint p4, uint p5, _SECURITY_ATTRIBUTES * p6, HKEY__ ** p7, uint * p8);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern uint ExpandEnvironmentStringsA(sbyte * p0, sbyte * p1, uint p2);

    /// <summary>
    /// EntryPoint binds this overload, which takes a second CString, to the export named
    /// CopyConstructString, while the other ConstructString overloads bind by their own name.
    /// </summary>
    [DllImport("Windows", EntryPoint="CopyConstructString", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CString * ConstructString(CString * p0, CString * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int RegCloseKey(HKEY__ * p0);

    /// <summary>
    /// With a null data pointer the call reports only the needed size through the last argument,
    /// the usual way to size a buffer before a second call.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int RegQueryValueExA(HKEY__ * p0, sbyte * p1, uint * p2, uint * p3, byte * p4, uint * p5);

    /// <summary>
    /// CSimpleStringT parameters receive a CString pointer cast down, as IsSingleCharMatch does
    /// before GetStringLength and GetCharAt.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern sbyte * GetStringPointer(CSimpleStringT * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int RegOpenKeyExA(HKEY__ * p0, sbyte * p1, uint p2, uint p3, HKEY__ ** p4);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CString * AssignString(CString * p0, CString * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int GetStringLength(CSimpleStringT * p0);

    /// <summary>
    /// Returns a writable character buffer of the string; the two ReleaseStringBuffer overloads
    /// further down take the same CSimpleStringT pointer.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern sbyte * GetStringBuffer(CSimpleStringT * p0, int p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CString * AssignString(CString * p0, sbyte * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CString * ConstructString(CString * p0, sbyte * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void DestroyString(CString * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CString * ConstructString(CString * p0);

    /// <summary>
    /// Together with PeekMessageA these form a message pump: a message peeked into a tagMSG is
    /// translated and then dispatched to its window procedure.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int DispatchMessageA(tagMSG * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int TranslateMessage(tagMSG * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int PeekMessageA(tagMSG * p0, HWND__ * p1, uint p2, uint p3, uint p4);

    /// <summary>
    /// Returns the calling thread's last Win32 error code.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern uint GetLastError();

    /// <summary>
    /// Takes the template as a string pointer; the internal overload of the same name turns a
    /// numeric resource ID into this form.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int CreateDialogFromTemplate(CDialog * p0, sbyte * p1, CWnd * p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int EnableWindow(HWND__ * p0, int p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int CallDefaultHandler(CWnd * p0);

    /// <summary>
    /// Blocks the calling thread for the given milliseconds; the wait methods call it with 100.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void Sleep(uint p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void DeleteArray(void * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void DestroyDialog(CDialog * p0);

    /// <summary>
    /// DestroyWaitDialog and DestroyAboutDialog forward to DestroyDialog after a pointer cast.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CDialog * ConstructDialog(CDialog * p0, uint p1, CWnd * p2);

    /// <summary>
    /// Its result is exactly what GetDlgEndMessRuntimeClass hands out.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CRuntimeClass * GetDialogRuntimeClass();

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int RunModal(CDialog * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int ShowWnd(CWnd * p0, int p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CWinThread * AfxGetThread();

    /// <summary>
    /// Case-insensitive comparison returning a value below, equal to or above zero, with 0 meaning
    /// equal ignoring case; lstrcmpiA follows the same rule.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int strcmpi(sbyte * p0, sbyte * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int SetForegroundWindow(HWND__ * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int ShowWindow(HWND__ * p0, int p1);

    /// <summary>
    /// Returns null when no top-level window matches; FindWindowByName passes that result straight
    /// to WindowFromHandle.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern HWND__ * FindWindowA(sbyte * p0, sbyte * p1);

    /// <summary>
    /// When a mutex of that name already exists the call still returns a handle and the last error
    /// becomes ERROR_ALREADY_EXISTS, which the SetLastError setting keeps readable afterwards.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void * CreateMutexA(_SECURITY_ATTRIBUTES * p0, int p1, sbyte * p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void AfxEnableControlContainer(COccManager * p0);

    /// <summary>
    /// DestroyAddinsApp forwards here after casting its object to CWinApp.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void DestroyWinApp(CWinApp * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CWinApp * ConstructWinApp(CWinApp * p0, sbyte * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CString * AssignString(CString * p0, byte * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CString * AppendString(CString * p0, CSimpleStringT * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CString * AppendString(CString * p0, sbyte * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int CompareStringNoCase(CString * p0, sbyte * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int DeleteChars(CString * p0, int p1, int p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int FindInString(CString * p0, sbyte p1, int p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int ReverseFindChar(CString * p0, sbyte p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern sbyte GetCharAt(CSimpleStringT * p0, int p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void ConcatenateStrings(CSimpleStringT * p0, sbyte * p1, int p2, sbyte * p3, int p4);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CString * ConstructString(CString * p0, IAtlStringMgr * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern IAtlStringMgr * GetStringManager(CString * p0);

    /// <summary>
    /// DestroyAddinsDialog ends by calling this and returns its result.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int DestroyWnd(CWnd * p0);

    /// <summary>
    /// Unloads a module handle; DestroyAddinsDialog calls it for hfCEP9xLib when that handle is not
    /// null.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int FreeLibrary(HINSTANCE__ * p0);

    /// <summary>
    /// Base handlers called by the overrides: HandleDialogCommand uses BaseOnCommand,
    /// CloseAddinsDialog uses BaseCloseDialog.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int BaseOnCommand(CWnd * p0, uint p1, int p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void BaseCloseDialog(CDialog * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int UpdateWindow(HWND__ * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void MoveWnd(CWnd * p0, int p1, int p2, int p3, int p4, int p5);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int GetWindowRect(HWND__ * p0, tagRECT * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void BaseOnPaint(CDialog * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int DrawIcon(HDC__ * p0, int p1, int p2, HICON__ * p3);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int GetClientRect(HWND__ * p0, tagRECT * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int GetSystemMetrics(int p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void DestroyPaintDC(CPaintDC * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CPaintDC * ConstructPaintDC(CPaintDC * p0, CWnd * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int IsIconic(HWND__ * p0);

    /// <summary>
    /// Writes the module's path into the buffer, up to the given number of characters, and returns
    /// the count copied.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern uint GetModuleFileNameA(HINSTANCE__ * p0, sbyte * p1, uint p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int BaseInitDialog(CDialog * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int FindFile(CFileFind * p0, sbyte * p1, uint p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern sbyte * lstrcatA(sbyte * p0, sbyte * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern sbyte * lstrcpyA(sbyte * p0, sbyte * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int EnableWnd(CWnd * p0, int p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void DestroyFileFind(CFileFind * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CFileFind * ConstructFileFind(CFileFind * p0);

    /// <summary>
    /// GetButtonCheck and SetButtonCheck take the dialog and a control ID; HandleDialogCommand uses
    /// them to copy one check state across a group.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void SetButtonCheck(CWnd * p0, int p1, uint p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern uint GetButtonCheck(CWnd * p0, int p1);

    /// <summary>
    /// SetDlgItemStatus calls this when asked only to query, with a negative status.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int IsWndEnabled(CWnd * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CWnd * GetDialogItem(CWnd * p0, int p1);

    /// <summary>
    /// Returns 0 for text that does not begin with a number, so 0 cannot be told apart from a parse
    /// failure.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int atoi(sbyte * p0);

    /// <summary>
    /// A nonzero last argument makes the copy fail when the target already exists; CopyFile passes
    /// it through unchanged.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int CopyFileA(sbyte * p0, sbyte * p1, int p2);

    /// <summary>
    /// SendWindowMessage forwards here with the HWND read from the CWnd object.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int SendMessageA(HWND__ * p0, uint p1, uint p2, int p3);

    /// <summary>
    /// By the Win32 convention a returned value greater than 32 means success; smaller values are
    /// error codes.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern HINSTANCE__ * ShellExecuteA(HWND__ * p0, sbyte * p1, sbyte * p2, sbyte * p3, sbyte * p4, int p5);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int GetWindowLongA(HWND__ * p0, int p1);

    /// <summary>
    /// Maps an HWND to a CWnd object; FindWindowByName uses it on the result of FindWindowA.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern CWnd * WindowFromHandle(HWND__ * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int DeleteFileA(sbyte * p0);

    /// <summary>
    /// ShowMessageBox forwards its four arguments here unchanged.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int WindowMessageBox(CWnd * p0, sbyte * p1, sbyte * p2, uint p3);

    /// <summary>
    /// The caller must fill the size member of the _OSVERSIONINFOA before the call, or it fails.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int GetVersionExA(_OSVERSIONINFOA * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int PathCrtFunction(sbyte * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern uint GetFullPathNameA(sbyte * p0, uint p1, sbyte * p2, sbyte ** p3);

    /// <summary>
    /// Converts UTF-16 text to a multibyte code page; passing 0 as the output size returns the
    /// needed byte count instead of converting.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int WideCharToMultiByte(uint p0, uint p1, char * p2, int p3, sbyte * p4, int p5, sbyte * p6, int * p7);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int IsBadStringPtrA(sbyte * p0, uint p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void ReleaseStringBuffer(CSimpleStringT * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.ThisCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void ReleaseStringBuffer(CSimpleStringT * p0, int p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int lstrlenA(sbyte * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int atol(sbyte * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int lstrcmpiA(sbyte * p0, sbyte * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int isdigit(int p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern HINSTANCE__ * LoadLibraryA(sbyte * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void * LoadImageA(HINSTANCE__ * p0, sbyte * p1, uint p2, int p3, int p4, uint p5);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern AFX_MODULE_STATE * AfxGetModuleState();

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern HICON__ * LoadIconA(HINSTANCE__ * p0, sbyte * p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern HINSTANCE__ * AfxFindResourceHandle(sbyte * p0, sbyte * p1);

    /// <summary>
    /// Like the entry point, declared Unmanaged with no DllImport, so the body is native code in
    /// this image.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged|MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void * _getFiberPtrId();

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void _amsg_exit(int p0);

    [MethodImpl(MethodImplOptions.Unmanaged|MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void __security_init_cookie();

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void RaiseRuntimeError();

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void _cexit();

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int __FrameUnwindFilter(_EXCEPTION_POINTERS * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void terminate();

    /// <summary>
    /// The exit-list initializers store their begin pointers through _encode_pointer, so readers
    /// need _decode_pointer to get the real address back.
    /// </summary>
    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void * _encode_pointer(void * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void * _decode_pointer(void * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void * _encoded_null();

    /// <summary>
    /// End-message dialogs report the plain dialog runtime class, since this returns
    /// GetDialogRuntimeClass unchanged.
    /// </summary>
    internal static CRuntimeClass * GetDlgEndMessRuntimeClass()
    {
        return GetDialogRuntimeClass();
    }

    /// <summary>
    /// Empty: this dialog exchanges no control data, and the other Exchange methods below are empty
    /// as well.
    /// </summary>
    internal static void ExchangeEndMessData(CDlgEndMess * t, CDataExchange * pDX)
    {
    }

    /// <summary>
    /// Every instance gets the same class-wide map; t is not read.
    /// </summary>
    internal static AFX_MSGMAP * GetEndMessMessageMap(CDlgEndMess * t)
    {
        return GetEndMessThisMessageMap();
    }

    /// <summary>
    /// Keeps the end-message dialog on screen at least 2000 ms. When shown, the tick count is
    /// stored at byte offset 116 of the object; when hidden, the thread sleeps in 100 ms steps
    /// until that stamp plus 2000 is no longer above GetTickCount. Example: shown at tick 50000,
    /// hidden at 50300, the loop runs about 17 times and ends once the tick reaches 52000.
    /// </summary>
    internal static void WaitAndHideEndMess(CDlgEndMess * t, int bShow, uint nStatus)
    {
        if (bShow != 0)
        {
            *(int *)((byte *)t + 116) = (int)GetTickCount();
        }
        else
        {
            // The if repeats the loop test, so a hide arriving after 2000 ms goes straight to the
            // default handler with no sleep.
            if ((uint)(*(int *)((byte *)t + 116) + 2000) > GetTickCount())
            {
                while ((uint)(*(int *)((byte *)t + 116) + 2000) > GetTickCount())
                {
                    Sleep(100u);
                }
            }
        }
        // Runs in both branches, and on a hide only after the delay, so the base show handling
        // never happens before the minimum time.
        CallDefaultHandler((CWnd *)t);
    }

    /// <summary>
    /// The ushort cast puts the ID into the low 16 bits of a pointer, the Win32 integer-resource
    /// form: an ID of 130 becomes pointer value 130, while higher bits are dropped, so 0x10082
    /// becomes 0x82.
    /// </summary>
    internal static int CreateDialogFromTemplate(CDialog * t, uint nIDTemplate, CWnd * pParentWnd)
    {
        return CreateDialogFromTemplate(t, (sbyte *)(ushort)nIDTemplate, pParentWnd);
    }

    /// <summary>
    /// Re-enables the native window whose HWND sits at byte offset 32 of the CWnd; BeginModalState
    /// disables the same handle, so calls to the two bracket a modal period.
    /// </summary>
    internal static void EndModalState(CWnd * t)
    {
        EnableWindow(*(HWND__ **)((byte *)t + 32), 1);
    }

    internal static void BeginModalState(CWnd * t)
    {
        EnableWindow(*(HWND__ **)((byte *)t + 32), 0);
    }

    /// <summary>
    /// These CObject hooks are empty, so dumping, validating and serializing do nothing for these
    /// objects.
    /// </summary>
    internal static void DumpObject(CObject * t, CDumpContext * dc)
    {
    }

    internal static void ValidateObject(CObject * t)
    {
    }

    internal static void SerializeObject(CObject * t, CArchive * ar)
    {
    }

    internal static void DestroyWaitDialog(CDlgWait * t)
    {
        DestroyDialog((CDialog *)t);
    }

    internal static void ExchangeWaitData(CDlgWait * t, CDataExchange * pDX)
    {
    }

    internal static AFX_MSGMAP * GetWaitMessageMap(CDlgWait * t)
    {
        return GetWaitThisMessageMap();
    }

    /// <summary>
    /// Same scheme as WaitAndHideEndMess with a 1000 ms minimum: shown at tick 8000 and hidden at
    /// 8200, it sleeps until the tick reaches 9000, about 8 steps of 100 ms.
    /// </summary>
    internal static void WaitForWaitDialog(CDlgWait * t, int bShow, uint nStatus)
    {
        if (bShow != 0)
        {
            *(int *)((byte *)t + 116) = (int)GetTickCount();
        }
        else
        {
            if ((uint)(*(int *)((byte *)t + 116) + 1000) > GetTickCount())
            {
                while ((uint)(*(int *)((byte *)t + 116) + 1000) > GetTickCount())
                {
                    Sleep(100u);
                }
            }
        }
        CallDefaultHandler((CWnd *)t);
    }

    internal static AFX_MSGMAP * GetAddinsAppMessageMap(CDorvaTroApp * t)
    {
        return GetAddinsAppThisMessageMap();
    }

    internal static void DestroyAddinsApp(CDorvaTroApp * t)
    {
        DestroyWinApp((CWinApp *)t);
    }

    internal static void DestroyAboutDialog(CAboutDlg * t)
    {
        DestroyDialog((CDialog *)t);
    }

    internal static void ExchangeAboutData(CAboutDlg * t, CDataExchange * pDX)
    {
    }

    internal static AFX_MSGMAP * GetAboutMessageMap(CAboutDlg * t)
    {
        return GetAboutThisMessageMap();
    }

    internal static void ExchangeAddinsDlgData(CDorvaTroDlg * t, CDataExchange * pDX)
    {
    }

    internal static AFX_MSGMAP * GetAddinsDlgMessageMap(CDorvaTroDlg * t)
    {
        return GetAddinsDlgThisMessageMap();
    }

    /// <summary>
    /// Chooses the process check by platform: a nonzero fCheck9x routes to the 95 variant, zero to
    /// the NT variant, and that variant's result is returned unchanged.
    /// </summary>
    internal static int fCheckExistProcess(sbyte * pszExeName)
    {
        int retVal;
        if (fCheck9x() != 0)
        {
            retVal = fCheckExistProcess95(pszExeName);
        }
        else
        {
            retVal = fCheckExistProcessNT(pszExeName);
        }
        return retVal;
    }

    /// <summary>
    /// A negative status only queries, returning the control's current enabled state. Zero or
    /// positive sets it and returns the same value, so SetDlgItemStatus(t, id, 1) enables the
    /// control and returns 1.
    /// </summary>
    internal static int SetDlgItemStatus(CDorvaTroDlg * t, int nID, int status)
    {
        CWnd * pWnd = GetDialogItem((CWnd *)t, nID);
        int result;
        if (status < 0)
        {
            result = IsWndEnabled(pWnd);
        }
        else
        {
            EnableWnd(pWnd, status);
            result = status;
        }
        return result;
    }

    /// <summary>
    /// Reads the icon handle stored at byte offset 356 of the dialog object.
    /// </summary>
    internal static HICON__ * GetDialogIcon(CDorvaTroDlg * t)
    {
        return *(HICON__ **)((byte *)t + 356);
    }

    /// <summary>
    /// UpdateAddinsDialog runs first, while the dialog and its controls still exist, and the base
    /// close handling runs after it.
    /// </summary>
    internal static void CloseAddinsDialog(CDorvaTroDlg * t)
    {
        UpdateAddinsDialog(t);
        BaseCloseDialog((CDialog *)t);
    }

    /// <summary>
    /// Keeps three groups of check boxes in step. The low word of wParam is the control ID, and
    /// subtracting 1000 selects a group: a click on 1015 gives case 15, the second group, whose
    /// enabled members 1003, 1014, 1015, 1016 and 1022 all receive 1015's check state. IDs outside
    /// the listed cases, including those below 1000, go to base handling only.
    /// </summary>
    internal static int HandleDialogCommand(CDorvaTroDlg * t, uint wParam, int lParam)
    {
        // The ushort cast drops the notification code in the high word, so any notification from a
        // grouped control triggers the copy.
        switch ((ushort)wParam - 1000)
        {
            case 0:
            case 1:
            case 2:
            case 4:
            case 21:
            {
                // The state is read from the control that sent the command and written to every
                // enabled member, the sender included, which leaves the sender's own state as it
                // was.
                int checkState = (int)GetButtonCheck((CWnd *)t, (ushort)wParam);
                // A disabled member keeps its own check state, because SetDlgItemStatus with -1
                // only reports whether it is enabled.
                if (SetDlgItemStatus(t, 1021, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1021, (uint)checkState);
                }
                if (SetDlgItemStatus(t, 1002, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1002, (uint)checkState);
                }
                if (SetDlgItemStatus(t, 1000, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1000, (uint)checkState);
                }
                if (SetDlgItemStatus(t, 1001, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1001, (uint)checkState);
                }
                if (SetDlgItemStatus(t, 1004, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1004, (uint)checkState);
                }
                break;
            }
            // Second group: 1003, 1014, 1015, 1016 and 1022, handled the same way as the first.
            case 3:
            case 14:
            case 15:
            case 16:
            case 22:
            {
                int checkState = (int)GetButtonCheck((CWnd *)t, (ushort)wParam);
                if (SetDlgItemStatus(t, 1022, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1022, (uint)checkState);
                }
                if (SetDlgItemStatus(t, 1003, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1003, (uint)checkState);
                }
                if (SetDlgItemStatus(t, 1014, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1014, (uint)checkState);
                }
                if (SetDlgItemStatus(t, 1015, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1015, (uint)checkState);
                }
                if (SetDlgItemStatus(t, 1016, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1016, (uint)checkState);
                }
                break;
            }
            // Third group: 1005, 1017, 1018, 1019 and 1025; a click on 1025, for example, gives
            // case 25.
            case 5:
            case 17:
            case 18:
            case 19:
            case 25:
            {
                int checkState = (int)GetButtonCheck((CWnd *)t, (ushort)wParam);
                if (SetDlgItemStatus(t, 1025, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1025, (uint)checkState);
                }
                if (SetDlgItemStatus(t, 1005, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1005, (uint)checkState);
                }
                if (SetDlgItemStatus(t, 1017, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1017, (uint)checkState);
                }
                if (SetDlgItemStatus(t, 1018, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1018, (uint)checkState);
                }
                if (SetDlgItemStatus(t, 1019, -1) != 0)
                {
                    SetButtonCheck((CWnd *)t, 1019, (uint)checkState);
                }
                break;
            }
        }
        // Base command handling runs after the group sync and before UpdateAddinsDialog; the base
        // result is what the caller receives.
        int retVal = BaseOnCommand((CWnd *)t, wParam, lParam);
        UpdateAddinsDialog(t);
        return retVal;
    }

    /// <summary>
    /// Unloads the library held in hfCEP9xLib, when one is held, before the window itself is
    /// destroyed.
    /// </summary>
    internal static int DestroyAddinsDialog(CDorvaTroDlg * t)
    {
        if (hfCEP9xLib != null)
        {
            FreeLibrary(hfCEP9xLib);
        }
        return DestroyWnd((CWnd *)t);
    }

    /// <summary>
    /// True only for a string of length exactly 1 whose first character equals ch2; the length test
    /// runs first, so an empty string never reaches GetCharAt, and both "" and "ab" give false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsSingleCharMatch(CString * str1, sbyte ch2)
    {
        return GetStringLength((CSimpleStringT *)str1) == 1 && GetCharAt((CSimpleStringT *)str1, 0) == ch2;
    }

    /// <summary>
    /// Returns nonzero on success, exactly as CopyFileA does.
    /// </summary>
    internal static int CopyFile(sbyte * lpExistingFileName, sbyte * lpNewFileName, int bFailIfExists)
    {
        return CopyFileA(lpExistingFileName, lpNewFileName, bFailIfExists);
    }

    /// <summary>
    /// Sends synchronously to the HWND at byte offset 32 of the CWnd and returns the window
    /// procedure's result.
    /// </summary>
    internal static int SendWindowMessage(CWnd * t, uint message, uint wParam, int lParam)
    {
        return SendMessageA(*(HWND__ **)((byte *)t + 32), message, wParam, lParam);
    }

    internal static CWnd * FindWindowByName(sbyte * lpszClassName, sbyte * lpszWindowName)
    {
        return WindowFromHandle(FindWindowA(lpszClassName, lpszWindowName));
    }

    internal static int DeleteFile(sbyte * lpFileName)
    {
        return DeleteFileA(lpFileName);
    }

    internal static int ShowMessageBox(CWnd * t, sbyte * lpszText, sbyte * lpszCaption, uint nType)
    {
        return WindowMessageBox(t, lpszText, lpszCaption, nType);
    }

    /// <summary>
    /// Returns false only while __native_dllmain_reason is 1 or 0, which Win32 defines as process
    /// attach and detach, and __native_vcclrit_reason is still uint.MaxValue. A uint.MaxValue in
    /// __native_dllmain_reason means no reason is recorded, which counts as safe.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsSafeForManagedCode()
    {
        if (__native_dllmain_reason == uint.MaxValue)
        {
            return true;
        }
        if (__native_vcclrit_reason != uint.MaxValue)
        {
            return true;
        }
        return __native_dllmain_reason != 1u && __native_dllmain_reason != 0u;
    }

    /// <summary>
    /// The cookie is not read and the result is always 0.
    /// </summary>
    internal static int KeepCookieAlive(void * cookie)
    {
        GC.KeepAlive(int.MaxValue);
        return 0;
    }

    /// <summary>
    /// True when HasProcessExitList() holds and perProcessStarted is false. Otherwise all three
    /// must hold: IsNativeStarted() is true, nativeStartedFromClassConstructor is
    /// false, and the native startup state is uninitialized.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool ShouldRunExitCleanup()
    {
        bool result;
        if (HasProcessExitList() && !(perProcessStarted))
        {
            result = true;
        }
        else
        {
            result = IsNativeStarted() && !(nativeStartedFromClassConstructor) && (__native_startup_state == __enative_startup_state.__uninitialized);
        }
        return result;
    }

    /// <summary>
    /// While this leaves 0 in place, OnProcessExit ignores exit notifications.
    /// </summary>
    internal static void ResetUnloadEventArmed()
    {
        unloadEventArmed = 0;
    }

    /// <summary>
    /// Lets the next armed OnProcessExit pass the Interlocked guard again.
    /// </summary>
    internal static void ResetExitFlag()
    {
        exitGuard = 0;
    }

    internal static void ClearStartupFlag()
    {
        startupComplete = false;
    }

    internal static void ResetAppDomainProgress()
    {
        appDomainProgress = CrtImplementationDetails.Progress.State.Uninitialized;
    }

    internal static void ResetRegisterProgress()
    {
        registerProgress = CrtImplementationDetails.Progress.State.Uninitialized;
    }

    internal static void ResetUnloadEventsProgress()
    {
        unloadEventsProgress = CrtImplementationDetails.Progress.State.Uninitialized;
    }

    internal static void ResetUnloadProgress()
    {
        unloadProgress = CrtImplementationDetails.Progress.State.Uninitialized;
    }

    /// <summary>
    /// The message is stored before StartNativeAndPerProcess() runs, so a failure inside
    /// StartNativeAndPerProcess() is reported with this text.
    /// </summary>
    internal static void InitializeDefaultAppDomain(CrtImplementationDetails.LanguageSupport * t)
    {
        SetHandleTarget((gcroot *)t, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
        StartNativeAndPerProcess();
    }

    /// <summary>
    /// As in InitializeDefaultAppDomain, the stage text is stored first, so if
    /// RegisterModuleUninitializer throws, the load exception carries this message.
    /// </summary>
    [DebuggerStepThrough]
    internal static void RegisterUnloadEvents(CrtImplementationDetails.LanguageSupport * t)
    {
        SetHandleTarget((gcroot *)t, "The C++ module failed to load during registration for the unload events.\n");
        RegisterModuleUninitializer(new EventHandler(OnProcessExit));
    }

    internal static void RunAppExitCallback()
    {
        _app_exit_callback();
    }

    /// <summary>
    /// Runs the exit callback, then clears perProcessStarted. The CRT is shut down only when
    /// nativeStarted is set. nativeStartedFromClassConstructor is
    /// cleared last. The cookie is not read, and the result is always 0.
    /// </summary>
    internal static int RunExitCleanup(void * cookie)
    {
        _exit_callback();
        perProcessStarted = false;
        if (nativeStarted)
        {
            _cexit();
            __native_startup_state = __enative_startup_state.__uninitialized;
            nativeStarted = false;
        }
        nativeStartedFromClassConstructor = false;
        return 0;
    }

    /// <summary>
    /// Runs the exit work at most once until exitGuard is reset: the handler must be armed and must
    /// be the caller that swaps exitGuard from 0 to 1. PrePrepareMethod and the reliability
    /// contract let it run during shutdown without failing on preparation.
    /// </summary>
    [PrePrepareMethod]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    internal static void OnProcessExit(object source, System.EventArgs arguments)
    {
        if (unloadEventArmed != 0 && Interlocked.Exchange(ref exitGuard, 1) == 0)
        {
            // The decrement comes before the callback; the domain that takes the count to 0 also
            // uninitializes the default domain. Example: with loadCount at 2, this call leaves 1
            // and skips that step.
            bool lastDomain = Interlocked.Decrement(ref loadCount) == 0;
            _app_exit_callback();
            if (lastDomain)
            {
                UninitializeDefaultDomain();
            }
        }
    }

    /// <summary>
    /// Gives back the count taken by StartNativeModule after a failed start, using the same
    /// decrement, callback and last-domain steps as OnProcessExit but without the unloadEventArmed
    /// and exitGuard checks.
    /// </summary>
    [DebuggerStepThrough]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    internal static void ReleaseAfterFailure(CrtImplementationDetails.LanguageSupport * t, System.Exception innerException)
    {
        try
        {
            bool lastDomain = Interlocked.Decrement(ref loadCount) == 0;
            RunAppExitCallback();
            if (lastDomain)
            {
                UninitializeDefaultDomain();
            }
        }
        catch (System.Exception exception)
        {
            // A failure during cleanup is thrown wrapped together with the original failure, so
            // neither is lost.
            ThrowNestedModuleLoadException(innerException, exception);
        }
        catch
        {
            // The bare catch covers thrown objects that do not derive from System.Exception; only
            // innerException is passed on.
            ThrowNestedModuleLoadException(innerException, null);
        }
    }

    /// <summary>
    /// Starts the native module and keeps a shared load count in loadCount. A stage message is stored
    /// in the handle before the work, so the catch blocks can report which stage failed. If storing
    /// the message throws, no count has been taken yet and nothing is released.
    /// </summary>
    [DebuggerStepThrough]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    internal static void StartNativeModule(CrtImplementationDetails.LanguageSupport * t)
    {
        bool incremented = false;
        // PrepareConstrainedRegions marks the following try as a constrained execution region, so
        // its catch and finally blocks are prepared before the try runs.
        RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            SetHandleTarget((gcroot *)t, "The C++ module failed to load.\n");
            RuntimeHelpers.PrepareConstrainedRegions();
            // The empty try with the work in finally makes the increment and the flag update one
            // unit: a finally is not cut short by a thread abort, so incremented is true exactly
            // when the count was raised.
            try
            {
            }
            finally
            {
                Interlocked.Increment(ref loadCount);
                incremented = true;
            }
            RunStartupStages(t);
        }
        catch (System.Exception exception)
        {
            if (incremented)
            {
                ReleaseAfterFailure(t, exception);
            }
            // The reported text is whatever stage message the handle holds when the exception
            // arrives.
            ThrowModuleLoadException(GetHandleTarget((gcroot *)t), exception);
        }
        catch
        {
            // The bare catch handles thrown objects that do not derive from System.Exception,
            // releasing the same way but with no inner exception.
            if (incremented)
            {
                ReleaseAfterFailure(t, null);
            }
            ThrowModuleLoadException(GetHandleTarget((gcroot *)t), null);
        }
    }

    /// <summary>
    /// Allocates the GCHandle before any stage message is stored; SetHandleTarget and
    /// GetHandleTarget depend on this having run first.
    /// </summary>
    internal static CrtImplementationDetails.LanguageSupport * InitializeLanguageSupport(CrtImplementationDetails.LanguageSupport * t)
    {
        AllocateHandle((gcroot *)t);
        return t;
    }

    /// <summary>
    /// Counterpart of InitializeLanguageSupport; afterwards the handle slot holds 0.
    /// </summary>
    internal static void ReleaseLanguageSupport(CrtImplementationDetails.LanguageSupport * t)
    {
        FreeHandle((gcroot *)t);
    }

    [DebuggerStepThrough]
    internal static gcroot * AllocateHandle(gcroot * t)
    {
        // A normal handle with no target yet; its value is kept as a 32-bit int in the first four
        // bytes of t, where the other handle helpers read it.
        IntPtr handle = (IntPtr)GCHandle.Alloc(null);
        *(int *)t = handle.ToInt32();
        return t;
    }

    [DebuggerStepThrough]
    internal static void FreeHandle(gcroot * t)
    {
        // Rebuilds the GCHandle from the 32-bit value in t; the slot is zeroed after Free so it no
        // longer holds the released value.
        nint handle = new System.IntPtr(*(int *)t);
        GCHandle gch = (GCHandle)handle;
        gch.Free();
        *(int *)t = 0;
    }

    /// <summary>
    /// Replaces the handle's target with message, which becomes the text of a later load exception;
    /// t is returned unchanged.
    /// </summary>
    [DebuggerStepThrough]
    internal static gcroot * SetHandleTarget(gcroot * t, string message)
    {
        nint handle = new System.IntPtr(*(int *)t);
        GCHandle gch = (GCHandle)handle;
        gch.Target = message;
        return t;
    }

    /// <summary>
    /// Casts the target to string, so the handle must hold a string or null when this is called.
    /// </summary>
    internal static string GetHandleTarget(gcroot * t)
    {
        nint handle = new System.IntPtr(*(int *)t);
        GCHandle gch = (GCHandle)handle;
        return (string)gch.Target;
    }

    /// <summary>
    /// Boxes the GCHandle into a ValueType so that callers can receive null when no cookie is
    /// stored.
    /// </summary>
    [DebuggerStepThrough]
    internal static System.ValueType GetLockHandle()
    {
        if (gcHandleCookie != null)
        {
            nint handle = new System.IntPtr(gcHandleCookie);
            return GCHandle.FromIntPtr(handle);
        }
        return null;
    }

    /// <summary>
    /// Depends only on GetLockObject returning non-null, not on gcHandleCookie directly.
    /// </summary>
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool HasHandle()
    {
        bool result;
        if (GetLockObject() == null)
        {
            result = false;
        }
        else
        {
            result = true;
        }
        return result;
    }

    /// <summary>
    /// The first call, made while GetLockObject() is null, clears the cookie, passes a new lock
    /// object to SetLockObject and resets the depth to 0. Every call then adds one to the depth.
    /// Example: two calls leave the depth at 2.
    /// </summary>
    [DebuggerStepThrough]
    internal static void EnsureHandle()
    {
        if (!(HasHandle()))
        {
            object lockObject = new object();
            gcHandleCookie = null;
            SetLockObject(lockObject);
            lockDepth = 0;
        }
        ++lockDepth;
    }

    /// <summary>
    /// Monitor.Enter blocks until the lock is acquired; with no lock object the call returns false
    /// at once without locking. A true result must be matched by TryExitLock on the same thread.
    /// </summary>
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool TryEnterLock()
    {
        bool retVal = false;
        if (HasHandle())
        {
            Monitor.Enter(GetLockObject());
            retVal = true;
        }
        return retVal;
    }

    /// <summary>
    /// Releases the monitor on GetLockObject() when it exists. The calling thread must already
    /// hold that monitor.
    /// </summary>
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool TryExitLock()
    {
        bool retVal = false;
        if (HasHandle())
        {
            Monitor.Exit(GetLockObject());
            retVal = true;
        }
        return retVal;
    }

    /// <summary>
    /// The depth rises even when the handle cannot be set up, so each call still owes one
    /// DecrementLockDepth.
    /// </summary>
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool EnsureAndCheckHandle()
    {
        EnsureHandle();
        return HasHandle();
    }

    /// <summary>
    /// Pairs with EnsureHandle. FreeLockObject() runs only when the depth drops to exactly 0; after two
    /// EnsureHandle calls, only the second decrement reaches it.
    /// </summary>
    [DebuggerStepThrough]
    internal static void DecrementLockDepth()
    {
        --lockDepth;
        if (lockDepth == 0)
        {
            FreeLockObject();
        }
    }

    /// <summary>
    /// Sets up an empty exit list of 128 bytes, which is 32 slots of 4 bytes each, so
    /// __exit_list_size holds 32.
    /// The start pointer is stored encoded. The end pointer equals the start, which marks the list
    /// as empty. Returns 0, leaving everything untouched, if no lock handle can be set up.
    /// </summary>
    [DebuggerStepThrough]
    internal static int _initatexit_m()
    {
        int retVal = 0;
        if (EnsureAndCheckHandle())
        {
            IntPtr block = Marshal.AllocHGlobal(128);
            __onexitbegin_m = (delegate*<void>*)_encode_pointer(block.ToPointer());
            __onexitend_m = __onexitbegin_m;
            __exit_list_size = 32u;
            retVal = 1;
        }
        return retVal;
    }

    /// <summary>
    /// Same layout as _initatexit_m for the app-domain list: a 128-byte block of 32 four-byte
    /// slots, with the encoded start stored in both begin and end so the list begins empty. When no
    /// lock handle exists, nothing is allocated and the three fields keep their values.
    /// </summary>
    [DebuggerStepThrough]
    internal static int _initatexit_app_domain()
    {
        if (EnsureAndCheckHandle())
        {
            IntPtr block = Marshal.AllocHGlobal(128);
            __onexitbegin_app_domain = (delegate*<void>*)_encode_pointer(block.ToPointer());
            __onexitend_app_domain = __onexitbegin_app_domain;
            __exit_list_size_app_domain = 32u;
        }
        return 1;
    }

    [DebuggerStepThrough]
    internal static ModuleHandle GetThisModuleHandle()
    {
        // The handle of the module that contains ThisModule, which ResolveFunctionPointer uses as
        // the scope for its tokens.
        return typeof(CrtImplementationDetails.ThisModule).Module.ModuleHandle;
    }

    /// <summary>
    /// Treats the pointer's value as a metadata method token, resolves it in this module and
    /// returns the method's native entry point. Example: a value of 0x06000012 names row 0x12 of
    /// the MethodDef table.
    /// </summary>
    [DebuggerStepThrough]
    internal static delegate*<void*> ResolveFunctionPointer(delegate*<void*> methodToken)
    {
        IntPtr functionPointer;
        RuntimeMethodHandle methodHandle;
        ModuleHandle moduleHandle = GetThisModuleHandle();
        // Resolution throws when the value is not a valid method token in this module.
        methodHandle = moduleHandle.ResolveMethodHandle((int)methodToken);
        functionPointer = methodHandle.GetFunctionPointer();
        return (delegate*<void*>)functionPointer.ToPointer();
    }
}
