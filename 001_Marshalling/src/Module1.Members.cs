using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using Native.Marshalling;

/// <summary>
/// The members Module1.cs uses but does not hold, the C++/CLI runtime's managed side, and Main.
/// </summary>
internal unsafe partial class Module1
{
    /// <summary>
    /// The shared load count: StartNativeModule takes one, each exit through OnProcessExit or a
    /// failed start gives one back, and the call that reaches 0 runs
    /// UninitializeDefaultDomain().
    /// </summary>
    internal static int loadCount;

    /// <summary>
    /// perProcessStarted: the per-process start-up has run; nativeStarted: the native start-up has
    /// run and the C runtime needs shutting down; nativeStartedFromClassConstructor: the native
    /// start-up ran from a class constructor. RunExitCleanup clears all three.
    /// </summary>
    internal static bool perProcessStarted, nativeStarted, nativeStartedFromClassConstructor;

    /// <summary>
    /// The process exit list, as _initatexit_m sets it up: encoded start (__onexitbegin_m) and end
    /// (__onexitend_m) pointers and its size in slots (__exit_list_size).
    /// </summary>
    internal static void* __onexitbegin_m, __onexitend_m;

    internal static uint __exit_list_size;

    internal static __enative_startup_state __native_startup_state;

    /// <summary>
    /// uint.MaxValue until a DllMain or the loader sets a reason.
    /// </summary>
    internal static uint __native_dllmain_reason = uint.MaxValue, __native_vcclrit_reason = uint.MaxValue;

    /// <summary>
    /// The helper library the 9x process check loads; DestroyAddinsDialog frees it.
    /// </summary>
    internal static HINSTANCE__ * hfCEP9xLib;

    [FixedAddressValueType]
    internal static AFX_MSGMAP endMessMap, waitMap, addinsAppMap, aboutMap, addinsDlgMap;

    internal static AFX_MSGMAP * GetEndMessThisMessageMap() { fixed (AFX_MSGMAP * map = &endMessMap) return map; }

    internal static AFX_MSGMAP * GetWaitThisMessageMap() { fixed (AFX_MSGMAP * map = &waitMap) return map; }

    internal static AFX_MSGMAP * GetAddinsAppThisMessageMap() { fixed (AFX_MSGMAP * map = &addinsAppMap) return map; }

    internal static AFX_MSGMAP * GetAboutThisMessageMap() { fixed (AFX_MSGMAP * map = &aboutMap) return map; }

    internal static AFX_MSGMAP * GetAddinsDlgThisMessageMap() { fixed (AFX_MSGMAP * map = &addinsDlgMap) return map; }

    /// <summary>
    /// Brings the add-ins dialog's window up to date after a command and before it closes.
    /// </summary>
    internal static void UpdateAddinsDialog(CDorvaTroDlg * t)
    {
        UpdateWindow(*(HWND__ **)((byte *)t + 32));
    }

    /// <summary>
    /// Nonzero on Windows 9x: the platform ID at offset 16 of the version info is 1
    /// (VER_PLATFORM_WIN32_WINDOWS).
    /// </summary>
    internal static int fCheck9x()
    {
        _OSVERSIONINFOA info;
        *(int *)&info = sizeof(_OSVERSIONINFOA);
        GetVersionExA(&info);
        return *(int *)((byte *)&info + 16) == 1 ? 1 : 0;
    }

    /// <summary>
    /// The 9x path: the tool-help functions come from KERNEL32, loaded once into hfCEP9xLib; a
    /// process snapshot is walked and each exe name compared with pszExeName, case ignored.
    /// </summary>
    internal static int fCheckExistProcess95(sbyte * pszExeName)
    {
        if (hfCEP9xLib == null)
        {
            hfCEP9xLib = LoadLibraryA(Ansi("KERNEL32.DLL"));
        }
        var createSnapshot = (delegate* unmanaged[Stdcall]<uint, uint, void *>)GetProcAddress(hfCEP9xLib, "CreateToolhelp32Snapshot");
        var first = (delegate* unmanaged[Stdcall]<void *, tagPROCESSENTRY32 *, int>)GetProcAddress(hfCEP9xLib, "Process32First");
        var next = (delegate* unmanaged[Stdcall]<void *, tagPROCESSENTRY32 *, int>)GetProcAddress(hfCEP9xLib, "Process32Next");
        void * snapshot = createSnapshot(2u, 0u); // TH32CS_SNAPPROCESS
        tagPROCESSENTRY32 entry;
        *(int *)&entry = sizeof(tagPROCESSENTRY32);
        int found = 0;
        for (int more = first(snapshot, &entry); more != 0 && found == 0; more = next(snapshot, &entry))
        {
            found = lstrcmpiA((sbyte *)&entry + 44, pszExeName) == 0 ? 1 : 0;
        }
        CloseHandle(snapshot);
        return found;
    }

    /// <summary>
    /// The NT path (PSAPI): each process ID is opened and its base name compared with pszExeName,
    /// case ignored.
    /// </summary>
    internal static int fCheckExistProcessNT(sbyte * pszExeName)
    {
        uint * ids = stackalloc uint[4096];
        sbyte * name = stackalloc sbyte[260];
        uint needed;
        EnumProcesses(ids, 4096 * 4, &needed);
        for (uint i = 0; i < needed / 4; i++)
        {
            void * process = OpenProcess(0x0410u, 0, ids[i]); // PROCESS_QUERY_INFORMATION | PROCESS_VM_READ
            if (process != null)
            {
                uint length = GetModuleBaseNameA(process, null, name, 260);
                CloseHandle(process);
                if (length != 0 && lstrcmpiA(name, pszExeName) == 0)
                {
                    return 1;
                }
            }
        }
        return 0;
    }

    /// <summary>
    /// The module's start-up stages, each storing its message before its work: the default app
    /// domain, then the unload events. Once they are registered, OnProcessExit acts.
    /// </summary>
    internal static void RunStartupStages(CrtImplementationDetails.LanguageSupport * t)
    {
        InitializeDefaultAppDomain(t);
        RegisterUnloadEvents(t);
        unloadEventArmed = 1;
    }

    /// <summary>
    /// Starts the default app domain's native and per-process parts; the native part once per
    /// process. A native start-up found still under way is a load failure. RunExitCleanup undoes this.
    /// </summary>
    internal static void StartNativeAndPerProcess()
    {
        if (__native_startup_state == __enative_startup_state.__initializing)
        {
            throw new InvalidOperationException("The native start-up is already under way.");
        }
        if (__native_startup_state == __enative_startup_state.__uninitialized)
        {
            __native_startup_state = __enative_startup_state.__initialized;
            nativeStarted = true;
        }
        perProcessStarted = true;
    }

    /// <summary>
    /// Whether the module has per-process exit work: its exit list is set up.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool HasProcessExitList()
    {
        return __onexitbegin_m != null;
    }

    /// <summary>
    /// Whether the module's native part has started.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsNativeStarted()
    {
        return nativeStarted;
    }

    /// <summary>
    /// Run by the last exit: undoes the default domain's start-up.
    /// </summary>
    internal static void UninitializeDefaultDomain()
    {
        RunExitCleanup(null);
    }

    internal static void _app_exit_callback()
    {
        RunExitList(ref __onexitbegin_app_domain, ref __onexitend_app_domain);
    }

    internal static void _exit_callback()
    {
        RunExitList(ref __onexitbegin_m, ref __onexitend_m);
    }

    /// <summary>
    /// Calls the exit list's functions, last added first, under the lock, then frees the list and
    /// gives back the lock depth its set-up took. A list that was never set up is left alone.
    /// </summary>
    internal static void RunExitList(ref void * begin, ref void * end)
    {
        if (begin == null)
        {
            return;
        }
        bool locked = TryEnterLock();
        try
        {
            void ** first = (void **)_decode_pointer(begin);
            for (void ** entry = (void **)_decode_pointer(end); entry-- > first;)
            {
                ((delegate*<void>)_decode_pointer(*entry))();
            }
            Marshal.FreeHGlobal((IntPtr)first);
            begin = end = null;
        }
        finally
        {
            if (locked)
            {
                TryExitLock();
            }
        }
        DecrementLockDepth();
    }

    /// <summary>
    /// The lock object, kept in the GCHandle that gcHandleCookie holds; null while there is none.
    /// </summary>
    internal static object GetLockObject()
    {
        return GetLockHandle() is GCHandle handle ? handle.Target : null;
    }

    internal static void SetLockObject(object lockObject)
    {
        gcHandleCookie = GCHandle.ToIntPtr(GCHandle.Alloc(lockObject)).ToPointer();
    }

    /// <summary>
    /// Frees the lock object's handle.
    /// </summary>
    internal static void FreeLockObject()
    {
        if (GetLockHandle() is GCHandle handle)
        {
            handle.Free();
            gcHandleCookie = null;
        }
    }

    /// <summary>
    /// CString's copy (its copy constructor) and release (its destructor).
    /// </summary>
    internal static void CopyString(CString * target, CString * source)
    {
        ConstructString(target, source);
    }

    internal static void ReleaseString(CString * target)
    {
        DestroyString(target);
    }

    internal static void ThrowModuleLoadException(string errorMessage)
    {
        throw new CrtImplementationDetails.ModuleLoadException(errorMessage, null);
    }

    internal static void ThrowModuleLoadException(string errorMessage, Exception innerException)
    {
        throw new CrtImplementationDetails.ModuleLoadException(errorMessage, innerException);
    }

    internal static void ThrowNestedModuleLoadException(Exception innerException, Exception nestedException)
    {
        throw new CrtImplementationDetails.ModuleLoadException("The C++ module failed to load, and releasing it failed as well.\n", innerException, nestedException);
    }

    /// <summary>
    /// The handler runs when the app domain unloads and when the process exits.
    /// </summary>
    internal static void RegisterModuleUninitializer(EventHandler handler)
    {
        AppDomain.CurrentDomain.DomainUnload += handler;
        AppDomain.CurrentDomain.ProcessExit += handler;
    }

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void * GetProcAddress(HINSTANCE__ * p0, string p1);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int CloseHandle(void * p0);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern int EnumProcesses(uint * p0, uint p1, uint * p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void * OpenProcess(uint p0, int p1, uint p2);

    [DllImport("Windows", SetLastError=true, CallingConvention=CallingConvention.StdCall)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [SuppressUnmanagedCodeSecurity]
    public static extern uint GetModuleBaseNameA(void * p0, HINSTANCE__ * p1, sbyte * p2, uint p3);

    internal static sbyte * Ansi(string text)
    {
        return (sbyte *)Marshal.StringToHGlobalAnsi(text);
    }

    internal static readonly int[][] CheckGroups =
    {
        new[] { 1000, 1001, 1002, 1004, 1021 },
        new[] { 1003, 1014, 1015, 1016, 1022 },
        new[] { 1005, 1017, 1018, 1019, 1025 },
    };

    /// <summary>
    /// Starts the module as the C++/CLI loader does, then runs the add-ins dialog: each control ID
    /// read from standard input is a click on it, 1 (OK) or 2 (Cancel) closes it. On OK the wait
    /// dialog stays up while the Office programs are looked for, then the end message shows.
    /// The exit is left to OnProcessExit.
    /// </summary>
    [STAThread]
    internal static void Main()
    {
        CrtImplementationDetails.LanguageSupport languageSupport;
        InitializeLanguageSupport(&languageSupport);
        StartNativeModule(&languageSupport);
        ReleaseLanguageSupport(&languageSupport);
        _initatexit_m();
        _initatexit_app_domain();

        CDorvaTroApp app;
        ConstructWinApp((CWinApp *)&app, null);
        CDorvaTroDlg dlg;
        CreateDialogFromTemplate((CDialog *)&dlg, 102u, null);
        Console.WriteLine("Type a control ID to click it, 1 for OK or 2 for Cancel.");
        int id = 2;
        for (string line = ""; line != null; line = Console.ReadLine())
        {
            if (int.TryParse(line, out id) && (id == 1 || id == 2))
            {
                break;
            }
            if (id != 0)
            {
                SendWindowMessage(GetDialogItem((CWnd *)&dlg, id), 0xF5u, 0u, 0); // BM_CLICK
                HandleDialogCommand(&dlg, (uint)id, 0);
            }
            foreach (int[] group in CheckGroups)
            {
                foreach (int member in group)
                {
                    Console.Write(member + (GetButtonCheck((CWnd *)&dlg, member) != 0 ? "[x] " : "[ ] "));
                }
                Console.WriteLine();
            }
        }
        CloseAddinsDialog(&dlg);
        if (id == 1)
        {
            CDlgWait wait;
            CreateDialogFromTemplate((CDialog *)&wait, 129u, (CWnd *)&dlg);
            ShowWnd((CWnd *)&wait, 5);
            WaitForWaitDialog(&wait, 1, 0u);
            string running = Array.Find(new[] { "EXCEL.EXE", "WINWORD.EXE", "POWERPNT.EXE" }, name => fCheckExistProcess(Ansi(name)) != 0);
            ShowWnd((CWnd *)&wait, 0);
            WaitForWaitDialog(&wait, 0, 0u);
            DestroyWaitDialog(&wait);
            if (running != null)
            {
                ShowMessageBox((CWnd *)&dlg, Ansi(running + " is running."), null, 0x30u);
            }
        }
        DestroyAddinsDialog(&dlg);
        if (id == 1)
        {
            CDlgEndMess endMess;
            CreateDialogFromTemplate((CDialog *)&endMess, 130u, null);
            ShowWnd((CWnd *)&endMess, 5);
            WaitAndHideEndMess(&endMess, 1, 0u);
            ShowWnd((CWnd *)&endMess, 0);
            WaitAndHideEndMess(&endMess, 0, 0u);
            DestroyDialog((CDialog *)&endMess);
        }
    }
}
