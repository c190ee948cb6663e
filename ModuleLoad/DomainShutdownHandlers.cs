/*
 * Keeps one process-wide stack of EventHandler callbacks and runs them when the application domain
 * unloads or the process exits. The static constructor builds the single instance, and that
 * instance's constructor subscribes OnDomainShutdown to both events. RegisterHandler pushes
 * callbacks under a shared lock, and OnDomainShutdown walks the stack under the same lock, so the
 * handler registered last runs first.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Security;
using System.Threading;

internal class DomainShutdownHandlers : Stack
{
	private static object syncRoot;

	internal static DomainShutdownHandlers Instance;

	[SecuritySafeCritical]
	internal void RegisterHandler(EventHandler handler)
	{
		bool lockTaken = false;
		RuntimeHelpers.PrepareConstrainedRegions();
		try
		{
			RuntimeHelpers.PrepareConstrainedRegions();
			// Entering inside the try with ref lockTaken lets the finally release the monitor only
			// when it was actually acquired.
			Monitor.Enter(syncRoot, ref lockTaken);
			// Prepares the handler ahead of time so it can run inside a constrained execution
			// region at shutdown.
			RuntimeHelpers.PrepareDelegate(handler);
			Push(handler);
		}
		finally
		{
			if (lockTaken)
			{
				Monitor.Exit(syncRoot);
			}
		}
	}

	[SecurityCritical]
	static DomainShutdownHandlers()
	{
		syncRoot = new object();
		Instance = new DomainShutdownHandlers();
	}

	[SecuritySafeCritical]
	private DomainShutdownHandlers()
	{
		EventHandler value = OnDomainShutdown;
		AppDomain.CurrentDomain.DomainUnload += value;
		AppDomain.CurrentDomain.ProcessExit += value;
	}

	[PrePrepareMethod]
	[SecurityCritical]
	private void OnDomainShutdown(object sender, EventArgs e)
	{
		bool lockTaken = false;
		RuntimeHelpers.PrepareConstrainedRegions();
		try
		{
			RuntimeHelpers.PrepareConstrainedRegions();
			Monitor.Enter(syncRoot, ref lockTaken);
			IEnumerator enumerator = GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					((EventHandler)enumerator.Current)(sender, e);
				}
			}
			finally
			{
				IDisposable disposable;
				if ((disposable = enumerator as IDisposable) != null)
				{
					disposable.Dispose();
				}
			}
		}
		finally
		{
			if (lockTaken)
			{
				Monitor.Exit(syncRoot);
			}
		}
	}
}
