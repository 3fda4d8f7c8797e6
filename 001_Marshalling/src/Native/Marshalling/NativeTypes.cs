/*
 * Each struct is empty and sized with StructLayout alone, so a local, a stackalloc or sizeof
 * reserves that many raw bytes and the managed code reads fields by byte offset. One native object
 * is often passed under several of these names through pointer casts, so a type's size must cover
 * every offset read through any name it is cast to. Most of the small ones appear only behind
 * pointers, where their size does not matter.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using Microsoft.VisualC;

namespace Native.Marshalling
{
	// Placeholders for the native (Win32, MFC, ATL, C runtime and C++/CLI gcroot) types of the
	// program's native half, which stubs/Windows stands in for. Sizes cover the offsets the code
	// reads: a window's handle at +32, the wait and end dialogs' tick count at +116, the add-ins
	// dialog's icon at +356, the platform ID at +16 of _OSVERSIONINFOA and the exe name at +44 of
	// tagPROCESSENTRY32.
	[StructLayout(LayoutKind.Sequential, Size = 40), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CWnd { }
	/// <summary>
	/// CreateDialogFromTemplate and DestroyDialog take a CDialog*, and callers cast larger dialog
	/// locals to it; only the pointer changes type, not the memory behind it.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 40), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CDialog { }
	/// <summary>
	/// CAboutDlg keeps the 40 bytes of a plain window, which is just enough for the handle read at
	/// +32.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 40), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CAboutDlg { }
	/// <summary>
	/// The tick count at +116 is an int, so 120 bytes is the smallest size that holds it (116 + 4).
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 120), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CDlgWait { }
	/// <summary>
	/// The tests pass CDlgWait and CDlgEndMess through one void* helper that writes +116, so both
	/// must keep this 120-byte layout.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 120), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CDlgEndMess { }
	/// <summary>
	/// 364 covers both the handle at +32, read by UpdateAddinsDialog and zeroed on destroy, and a
	/// pointer-sized icon at +356 (356 + 8).
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 364), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CDorvaTroDlg { }
	/// <summary>
	/// fCheck9x writes sizeof(_OSVERSIONINFOA) into the first int before calling GetVersionExA, so
	/// this size is the size the call receives.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 148), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct _OSVERSIONINFOA { }
	/// <summary>
	/// fCheckExistProcess95 also stores sizeof into the first int before Process32First, then reads
	/// the exe name at +44 as an ANSI string.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 304), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct tagPROCESSENTRY32 { }
	/// <summary>
	/// A gcroot slot is four bytes, and the tests expect it to read as int 0 once FreeHandle has
	/// run. LanguageSupport has the same size and is passed where a gcroot* is expected.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct gcroot { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CWinApp { }
	/// <summary>
	/// Main casts a CDorvaTroApp local to CWinApp* for ConstructWinApp, so the two keep the same
	/// size.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CDorvaTroApp { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CWinThread { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CObject { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CRuntimeClass { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CDataExchange { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CDumpContext { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CArchive { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CFileFind { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CFileStatus { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CPaintDC { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct COccManager { }
	/// <summary>
	/// The map fields in Module1 are [FixedAddressValueType], so the pointers their
	/// Get…ThisMessageMap methods return stay valid after the fixed block ends.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct AFX_MSGMAP { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct AFX_MODULE_STATE { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct CSimpleStringT { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct IAtlStringMgr { }
	/// <summary>
	/// Module1.Members uses HWND__ and HINSTANCE__ only as pointer targets, so their size does not
	/// enter those reads.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct HWND__ { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct HICON__ { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct HINSTANCE__ { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct HKEY__ { }
	[StructLayout(LayoutKind.Sequential, Size = 4), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct HDC__ { }
	[StructLayout(LayoutKind.Sequential, Size = 28), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct tagMSG { }
	/// <summary>
	/// A RECT is four 4-byte edges: 4 × 4 = 16.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 16), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct tagRECT { }
	[StructLayout(LayoutKind.Sequential, Size = 12), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct _SECURITY_ATTRIBUTES { }
	/// <summary>
	/// Two 32-bit halves of a 64-bit time value give 8 bytes.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 8), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct _FILETIME { }
	[StructLayout(LayoutKind.Sequential, Size = 8), MiscellaneousBits(64), NativeCppClass, DebugInfoInPDB] internal struct _EXCEPTION_POINTERS { }

	// The C runtime's native start-up state.
	internal enum __enative_startup_state { __uninitialized, __initializing, __initialized }
}
