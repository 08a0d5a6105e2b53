/*
 * Sends an exception to a handler found by reflection, a static non-public method in a type
 * sharing cb's namespace. If a handler is found, it is queued on the current thread's dispatcher
 * at ApplicationIdle priority with the exception as its argument. Otherwise the exception is
 * thrown at once.
 */
using System;
using System.Reflection;
using System.Windows.Threading;

internal class ExceptionDispatcher
{
    [System.Diagnostics.DebuggerNonUserCode]
    public static void DispatchException(Exception exception)
    {
        MethodInfo methodInfo = null;
        string element = typeof(cb).Namespace;
        System.Type[] types = typeof(ExceptionDispatcher).Assembly.GetTypes();
        foreach (System.Type type in types)
        {
            if (type.Namespace == element)
            {
                MethodInfo[] methods = type.GetMethods(System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic);
                // A type qualifies only if it has exactly one static non-public method and that
                // method returns Exception. The first such type in GetTypes order is used.
                if (methods.Length == 1 && methods[0].ReturnType == typeof(Exception))
                {
                    methodInfo = methods[0];
                    break;
                }
            }
        }

        if (methodInfo != null)
        {
            System.Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.ApplicationIdle,
                Delegate.CreateDelegate(typeof(ExceptionHandler), methodInfo), exception);
        }
        else
        {
            // Throwing the caught instance this way replaces its stack trace with this location.
            throw exception;
        }
    }

    /// <summary>
    /// The signature that the discovered method is bound to.
    /// </summary>
    private delegate Exception ExceptionHandler(Exception exception);
}
