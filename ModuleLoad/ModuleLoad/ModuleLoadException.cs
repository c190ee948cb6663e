/*
 * Exception for a C++ module failing to load. Nested holds the message text for a second exception
 * raised after the primary one. The protected constructor supports deserialization.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;

namespace ModuleLoad;

[Serializable]
internal class ModuleLoadException : Exception
{
	public const string Nested = "A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n";

	protected ModuleLoadException(SerializationInfo info, StreamingContext context)
		: base(info, context)
	{
	}

	public ModuleLoadException(string message, Exception innerException)
		: base(message, innerException)
	{
	}

	public ModuleLoadException(string message)
		: base(message)
	{
	}
}
