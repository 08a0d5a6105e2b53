/*
 * Logging entry points for the licensing code. Every method is empty and marked Conditional on
 * LICENSE_LOGGING, so calls to them are dropped from callers built without that symbol.
 */
using System.Diagnostics;

internal class LicenseLog
{
    [Conditional("LICENSE_LOGGING")]
    public static void LogMessage(string message)
    {
    }

    [Conditional("LICENSE_LOGGING")]
    public static void LogFormat(string format, params object[] args)
    {
    }

    [Conditional("LICENSE_LOGGING")]
    public static void LogStart()
    {
    }

    [Conditional("LICENSE_LOGGING")]
    public static void LogException(string message, System.Exception exception)
    {
    }

    [Conditional("LICENSE_LOGGING")]
    public static void LogEnd()
    {
    }

    [Conditional("LICENSE_LOGGING")]
    public static void LogFlush()
    {
    }
}
