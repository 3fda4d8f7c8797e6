/*
 * xUnit creates a new class instance for each test and disposes it afterward. Each test therefore
 * runs between two Reset calls and can set Module1's statics to whatever case it needs. The tests
 * call the same members Main and the loader use, and by driving those members directly they pin
 * down counts, order and timing.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using Native.Marshalling;
using Xunit;

// The setup program's jobs, through Module1 as Main and the C++/CLI loader join them. Module1 keeps
// its state in statics: each test starts and ends from the state a new process has.
public unsafe class ModuleTests : IDisposable
{
    public ModuleTests() => Reset();

    public void Dispose() => Reset();

    /// <summary>
    /// FreeLockObject frees one handle per call, so the loop runs until HasHandle is false. The
    /// rest of Reset returns every counter and flag to zero, null or false. It also sets the
    /// start-up state back to uninitialized, so StartNativeModule takes its first-start path again.
    /// </summary>
    static void Reset()
    {
        while (Module1.HasHandle()) Module1.FreeLockObject();
        Module1.lockDepth = 0;
        Module1.loadCount = 0;
        Module1.ResetUnloadEventArmed();
        Module1.ResetExitFlag();
        Module1.__onexitbegin_m = Module1.__onexitend_m = null;
        Module1.__onexitbegin_app_domain = Module1.__onexitend_app_domain = null;
        Module1.__native_startup_state = __enative_startup_state.__uninitialized;
        Module1.perProcessStarted = Module1.nativeStarted = Module1.nativeStartedFromClassConstructor = false;
    }

    /// <summary>
    /// Any nonzero check state counts as checked.
    /// </summary>
    static bool Checked(CDorvaTroDlg* dlg, int id) => Module1.GetButtonCheck((CWnd*)dlg, id) != 0;

    [Fact]
    public void ClickSyncsItsGroupButNotDisabledMembersOrOtherGroups()
    {
        CDorvaTroDlg dialog;
        CDorvaTroDlg* dlg = &dialog;
        Module1.CreateDialogFromTemplate((CDialog*)dlg, 102u, null);
        Module1.SetDlgItemStatus(dlg, 1002, 0);
        Module1.SetButtonCheck((CWnd*)dlg, 1014, 1u);

        // 1002 has been disabled and 1014 checked beforehand. A click on 1000 should set the other
        // four members of group 0, leave 1002 off, and leave 1014 as the only checked box in group
        // 1.
        Module1.SendWindowMessage(Module1.GetDialogItem((CWnd*)dlg, 1000), 0xF5u, 0u, 0);
        Module1.HandleDialogCommand(dlg, 1000u, 0);

        Assert.All(new[] { 1000, 1001, 1004, 1021 }, id => Assert.True(Checked(dlg, id)));
        Assert.False(Checked(dlg, 1002));
        Assert.Equal(new[] { false, true, false, false, false }, Array.ConvertAll(Module1.CheckGroups[1], id => Checked(dlg, id)));
        Assert.All(Module1.CheckGroups[2], id => Assert.False(Checked(dlg, id)));

        // The notification code in the high word is ignored.
        Module1.SetButtonCheck((CWnd*)dlg, 1019, 1u);
        // (1 << 16) | 1019 = 66555. Its low word, 1019, is a member of group 2, so all five
        // members of that group end up checked.
        Module1.HandleDialogCommand(dlg, (1u << 16) | 1019u, 0);
        Assert.All(Module1.CheckGroups[2], id => Assert.True(Checked(dlg, id)));

        Module1.CloseAddinsDialog(dlg);
        // Destroying the dialog returns 1 and zeroes the window handle at +32.
        Assert.Equal(1, Module1.DestroyAddinsDialog(dlg));
        Assert.True(*(IntPtr*)((byte*)dlg + 32) == IntPtr.Zero);
    }

    /// <summary>
    /// The function-pointer parameter lets one helper time both dialog kinds. The first
    /// show-and-hide pair measures the minimum the dialog stays up. Then the tick count at +116 is
    /// backdated, and a further hide must return at once.
    /// </summary>
    static long ShownFor(delegate*<void*, int, uint, void> onShowWindow, void* dialog)
    {
        Module1.CreateDialogFromTemplate((CDialog*)dialog, 129u, null);
        var clock = Stopwatch.StartNew();
        onShowWindow(dialog, 1, 0u);
        onShowWindow(dialog, 0, 0u);
        long shown = clock.ElapsedMilliseconds;
        // Shown long ago: hiding does not wait.
        *(int*)((byte*)dialog + 116) = (int)Module1.GetTickCount() - 5000;
        clock.Restart();
        onShowWindow(dialog, 0, 0u);
        // A backdated show time of 5000 ms is past both minimums, so this hide must take under 200
        // ms.
        Assert.True(clock.ElapsedMilliseconds < 200);
        Module1.DestroyDialog((CDialog*)dialog);
        return shown;
    }

    [Fact]
    public void WaitAndEndDialogsStayUpTheirMinimum()
    {
        CDlgWait wait;
        CDlgEndMess endMess;
        // The wait dialog must stay up about 1000 ms and the end dialog about 2000 ms. Each upper
        // bound allows 400 ms of scheduling slack.
        Assert.InRange(ShownFor((delegate*<void*, int, uint, void>)(delegate*<CDlgWait*, int, uint, void>)&Module1.WaitForWaitDialog, &wait), 990, 1400);
        Assert.InRange(ShownFor((delegate*<void*, int, uint, void>)(delegate*<CDlgEndMess*, int, uint, void>)&Module1.WaitAndHideEndMess, &endMess), 1990, 2400);
    }

    [Fact]
    public void ProcessCheckFindsARunningProcessByTheNineXAndTheNTPath()
    {
        // A fresh directory and a copy of /bin/sleep give the test process a name no other process
        // shares. The mixed-case name then checks that the comparison ignores case.
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        string exe = Path.Combine(dir, "PROCCHECK.EXE");
        File.Copy("/bin/sleep", exe);
        sbyte* name = Module1.Ansi("ProcCheck.exe");
        using (Process process = Process.Start(exe, "30"))
        {
            try
            {
                // Process.Start may return before the child has become PROCCHECK.EXE.
                System.Threading.SpinWait.SpinUntil(() => File.ReadAllText($"/proc/{process.Id}/comm") == "PROCCHECK.EXE\n", 5000);
                // This host is expected not to report 9x. The test still calls the general check
                // and both paths directly, and the 9x path must leave its library handle set.
                Assert.Equal(0, Module1.fCheck9x());
                Assert.Equal(1, Module1.fCheckExistProcess(name));
                Assert.Equal(1, Module1.fCheckExistProcessNT(name));
                Assert.Equal(1, Module1.fCheckExistProcess95(name));
                Assert.True(Module1.hfCEP9xLib != null);
            }
            finally
            {
                // The process is killed and awaited before the directory is deleted, so the two
                // checks after the using block see it gone.
                process.Kill();
                process.WaitForExit();
                Directory.Delete(dir, true);
            }
        }
        Assert.Equal(0, Module1.fCheckExistProcessNT(name));
        Assert.Equal(0, Module1.fCheckExistProcess95(name));
    }

    /// <summary>
    /// The first start should take one count, arm the unload events and end in the initialized
    /// state. The message holder then holds the last stage's message. Forcing the state to
    /// __initializing makes StartNativeAndPerProcess throw, so the second start fails at its first
    /// stage and gives its count back: loadCount stays at 1.
    /// </summary>
    [Fact]
    public void StartUpCountsOnceAndAFailedOneGivesTheCountBackAndThrowsItsStage()
    {
        CrtImplementationDetails.LanguageSupport support;
        Module1.InitializeLanguageSupport(&support);
        Module1.StartNativeModule(&support);
        Assert.Equal(1, Module1.loadCount);
        Assert.Equal(1, Module1.unloadEventArmed);
        Assert.Equal(__enative_startup_state.__initialized, Module1.__native_startup_state);
        Assert.Equal("The C++ module failed to load during registration for the unload events.\n", Module1.GetHandleTarget((gcroot*)&support));

        Module1.__native_startup_state = __enative_startup_state.__initializing;
        // A lambda that captured support would make it a moveable variable, and &support would no
        // longer compile; capturing the pointer t avoids this.
        CrtImplementationDetails.LanguageSupport* t = &support;
        var error = Assert.Throws<CrtImplementationDetails.ModuleLoadException>(() => Module1.StartNativeModule(t));
        Assert.Equal("The C++ module failed to load while attempting to initialize the default appdomain.\n", error.Message);
        Assert.IsType<InvalidOperationException>(error.InnerException);
        Assert.Equal(1, Module1.loadCount);
        Module1.ReleaseLanguageSupport(&support);
    }

    [Fact]
    public void ExitGateLetsOneCallerThroughAndTheLastExitCleansUp()
    {
        // Trace: while unloadEventArmed is 0, the exit leaves the count at 2. Once armed, two
        // exits lower it only to 1, because the first exit closes the gate. ResetExitFlag reopens
        // it, and the exit that reaches 0 clears the start-up flags.
        Module1.loadCount = 2;
        Module1.perProcessStarted = Module1.nativeStarted = true;
        Module1.OnProcessExit(null, EventArgs.Empty);
        Assert.Equal(2, Module1.loadCount);

        Module1.unloadEventArmed = 1;
        Module1.OnProcessExit(null, EventArgs.Empty);
        Module1.OnProcessExit(null, EventArgs.Empty);
        Assert.Equal(1, Module1.loadCount);
        Assert.True(Module1.perProcessStarted);

        Module1.ResetExitFlag();
        Module1.OnProcessExit(null, EventArgs.Empty);
        Assert.Equal(0, Module1.loadCount);
        Assert.False(Module1.perProcessStarted || Module1.nativeStarted);
    }

    [Fact]
    public void MessageHolderKeepsTheLastMessageUntilFreed()
    {
        gcroot holder;
        Module1.AllocateHandle(&holder);
        Assert.Null(Module1.GetHandleTarget(&holder));
        Module1.SetHandleTarget(&holder, "first");
        Module1.SetHandleTarget(&holder, "second");
        Assert.Equal("second", Module1.GetHandleTarget(&holder));
        Module1.FreeHandle(&holder);
        Assert.Equal(0, *(int*)&holder);
        gcroot* t = &holder;
        Assert.Throws<InvalidOperationException>(() => Module1.GetHandleTarget(t));
    }

    [Fact]
    public void LockDepthFreesTheLockAtZero()
    {
        Assert.False(Module1.TryEnterLock());
        Module1.EnsureHandle();
        object lockObject = Module1.GetLockObject();
        Module1.EnsureHandle();
        Assert.Same(lockObject, Module1.GetLockObject());
        Assert.Equal(2, Module1.lockDepth);
        Assert.True(Module1.TryEnterLock());
        Assert.True(Module1.TryExitLock());
        Module1.DecrementLockDepth();
        Assert.True(Module1.HasHandle());
        Module1.DecrementLockDepth();
        Assert.False(Module1.HasHandle());
        Assert.False(Module1.TryExitLock());
    }

    static string calls = "";
    static void First() => calls += "1";
    static void Second() => calls += "2";

    /// <summary>
    /// Appends an entry the way the exit list stores them: it decodes end, stores the encoded
    /// function there, and re-encodes end one slot further on.
    /// </summary>
    static void Add(ref void* end, delegate*<void> function)
    {
        void** slot = (void**)Module1._decode_pointer(end);
        *slot = Module1._encode_pointer(function);
        end = Module1._encode_pointer(slot + 1);
    }

    [Fact]
    public void AtExitListsStartEmptyAndRunLastAddedFirst()
    {
        // Both lists start with 32 slots. begin equal to end means empty, while the buffer behind
        // them is still allocated.
        Assert.Equal(1, Module1._initatexit_m());
        Assert.Equal(1, Module1._initatexit_app_domain());
        Assert.Equal(32u, Module1.__exit_list_size);
        Assert.Equal(32u, Module1.__exit_list_size_app_domain);
        Assert.True(Module1.__onexitbegin_m == Module1.__onexitend_m && Module1._decode_pointer(Module1.__onexitbegin_m) != null);
        Assert.True(Module1.__onexitbegin_app_domain == Module1.__onexitend_app_domain);

        calls = "";
        Add(ref Module1.__onexitend_app_domain, &First);
        Add(ref Module1.__onexitend_app_domain, &Second);
        Add(ref Module1.__onexitend_m, &First);
        // The app-domain list runs last-added first and gives "21". The lock handle survives this
        // run, and only freeing the second list frees it, so each list's set-up holds one level of
        // lock depth.
        Module1._app_exit_callback();
        Assert.Equal("21", calls);
        Assert.True(Module1.HasHandle());
        Module1._exit_callback();
        Assert.Equal("211", calls);
        Assert.True(Module1.__onexitbegin_m == null && Module1.__onexitbegin_app_domain == null);
        Assert.False(Module1.HasHandle());
    }

    [Fact]
    public void ResolveFunctionPointerGivesTheMethodsEntryPoint()
    {
        var method = typeof(Module1).GetMethod("UninitializeDefaultDomain", System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic);
        // The method's metadata token is passed in pointer form. Resolving it must give the same
        // entry point as the runtime's MethodHandle.
        var entry = Module1.ResolveFunctionPointer((delegate*<void*>)method.MetadataToken);
        Assert.Equal(method.MethodHandle.GetFunctionPointer(), (IntPtr)entry);
    }
}
