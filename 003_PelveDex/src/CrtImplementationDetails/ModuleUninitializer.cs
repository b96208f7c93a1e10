/*
 * Keeps one process-wide stack of EventHandler callbacks and runs them when the current AppDomain
 * unloads or the process exits. The static constructor creates the single instance. Its private
 * constructor hooks SingletonDomainUnload to both events. AddHandler pushes callbacks onto the
 * stack, and SingletonDomainUnload walks the stack and invokes each one. Both methods take the
 * same static lock, so another thread cannot push while the walk is running.
 */
#nullable disable
namespace CrtImplementationDetails;

using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Security;
using System.Threading;

internal class ModuleUninitializer : Stack
{
    /// <summary>
    /// Static, so every instance and both methods serialize on one monitor.
    /// </summary>
    private static readonly object @lock = new();

    [SecuritySafeCritical]
    internal void AddHandler(EventHandler handler)
    {
        var lockTaken = false;
        RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            RuntimeHelpers.PrepareConstrainedRegions();
            // Passing lockTaken by ref lets the finally release the monitor only if it was
            // actually acquired.
            Monitor.Enter(@lock, ref lockTaken);
            // Prepares the delegate for use inside a constrained execution region before it is
            // stored.
            RuntimeHelpers.PrepareDelegate(handler);
            Push(handler);
        }
        finally
        {
            if (lockTaken)
            {
                Monitor.Exit(@lock);
            }
        }
    }

    internal static ModuleUninitializer _ModuleUninitializer;

    [SecurityCritical]
    static ModuleUninitializer()
    {
        _ModuleUninitializer = new ModuleUninitializer();
    }

    [SecuritySafeCritical]
    private ModuleUninitializer()
    {
        EventHandler handler = SingletonDomainUnload;

        AppDomain.CurrentDomain.DomainUnload += handler;
        AppDomain.CurrentDomain.ProcessExit += handler;
    }

    [PrePrepareMethod]
    [SecurityCritical]
    private void SingletonDomainUnload(object source, EventArgs arguments)
    {
        var lockTaken = false;
        RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            RuntimeHelpers.PrepareConstrainedRegions();
            Monitor.Enter(@lock, ref lockTaken);
            // The non-generic Stack enumerates from the top, so handlers run last-added first.
            var enumerator = GetEnumerator();
            try
            {
                while (enumerator.MoveNext())
                {
                    ((EventHandler)enumerator.Current).Invoke(source, arguments);
                }
            }
            finally
            {
                if (enumerator is IDisposable disposable)
                {
                    disposable.Dispose();
                }
            }
        }
        finally
        {
            if (lockTaken)
            {
                Monitor.Exit(@lock);
            }
        }
    }
}
