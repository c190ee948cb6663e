/*
 * A load exception that carries a nested exception besides its inner one, for a failure raised
 * while the first was being handled. ToString prints the type, the message, and the primary and
 * nested exception texts between marker lines, showing a missing part as empty. GetObjectData and
 * the deserializing constructor both use the key "NestedException", so the two must stay in step.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Security;

namespace ModuleLoad;

[Serializable]
internal class ModuleLoadExceptionHandlerException : ModuleLoadException
{
	private const string formatString = "\n{0}: {1}\n--- Start of primary exception ---\n{2}\n--- End of primary exception ---\n\n--- Start of nested exception ---\n{3}\n--- End of nested exception ---\n";

	private Exception nestedException;

	public Exception NestedException
	{
		get
		{
			return nestedException;
		}
		set
		{
			nestedException = value;
		}
	}

	protected ModuleLoadExceptionHandlerException(SerializationInfo info, StreamingContext context)
		: base(info, context)
	{
		NestedException = (Exception)info.GetValue("NestedException", typeof(Exception));
		// Keeps this object reachable up to this point, so it is not collected while its members
		// are still in use.
		GC.KeepAlive(this);
	}

	public ModuleLoadExceptionHandlerException(string message, Exception innerException, Exception nestedException)
		: base(message, innerException)
	{
		NestedException = nestedException;
	}

	public override string ToString()
	{
		string innerText = ((InnerException != null) ? InnerException.ToString() : string.Empty);
		string nestedText = ((NestedException != null) ? NestedException.ToString() : string.Empty);
		string result = string.Format(formatString, GetType(), Message ?? string.Empty, innerText ?? string.Empty, nestedText ?? string.Empty);
		GC.KeepAlive(this);
		return result;
	}

	[SecurityCritical]
	public override void GetObjectData(SerializationInfo info, StreamingContext context)
	{
		base.GetObjectData(info, context);
		info.AddValue("NestedException", NestedException, typeof(Exception));
		GC.KeepAlive(this);
	}
}
