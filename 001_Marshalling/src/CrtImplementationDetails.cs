using System;
using System.Runtime.InteropServices;

namespace CrtImplementationDetails
{
	// The C++/CLI runtime's module start-up: LanguageSupport holds the GC handle of the stage message.
	[StructLayout(LayoutKind.Sequential, Size = 4)]
	internal struct LanguageSupport { }

	internal static class Progress
	{
		internal enum State { Uninitialized }
	}

	// Any type of this module: its Module resolves method tokens.
	internal static class ThisModule { }

	// Thrown when the module fails to load; NestedException is a second failure met while releasing it.
	internal class ModuleLoadException : Exception
	{
		internal readonly Exception NestedException;

		internal ModuleLoadException(string message, Exception innerException, Exception nestedException = null) : base(message, innerException)
		{
			NestedException = nestedException;
		}
	}
}
