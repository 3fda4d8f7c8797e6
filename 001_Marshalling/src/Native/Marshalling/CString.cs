/*
 * Four-byte native value type whose copy and release operations pass pointers straight to
 * Module1's CopyString and ReleaseString helpers.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualC;

namespace Native.Marshalling
{
	[StructLayout(LayoutKind.Sequential, Size = 4)]
	[MiscellaneousBits(64)]
	[NativeCppClass]
	[DebugInfoInPDB]
	internal struct CString
	{
		[SpecialName]
		public unsafe static void CopyFrom(CString* target, CString* source)
		{
			// Neither pointer is checked for null before being forwarded.
			Module1.CopyString(target, source);
		}

		[SpecialName]
		public unsafe static void Release(CString* target)
		{
			Module1.ReleaseString(target);
		}
	}
}
