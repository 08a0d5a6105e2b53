/*
 * Applies the Reader3ds license once per process, using LicenseHelper's application key when one
 * is set and its embedded license otherwise.
 */
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using Elvozo.Licensing.Reader3ds;

[SuppressMessage("Microsoft.Design", "CA1811:AvoidUncalledPrivateCode")]
internal class LicenseGuard
{
    #region EnsureLicensed
    [DebuggerNonUserCode]
    internal static void EnsureLicensed(object executingAssembly)
    {
        // The outer check skips the lock once setup is done, and the inner check stops a thread
        // that waited on the lock from applying the license a second time.
        if (!IsLicenseSetup)
            lock (_SyncObject)
                if (!IsLicenseSetup)
                {
                    if (LicenseHelper.ApplicationLicenseKey != null)
                        LicenseGuard2.ApplyLicenseKey(typeof(Elvozo.Reader3ds), executingAssembly, LicenseHelper.ApplicationLicenseKey);
                    else
                        LicenseGuard2.ApplyEmbeddedLicense(typeof(Elvozo.Reader3ds), executingAssembly, LicenseHelper.EmbeddedLicenseAssembly);
                    // Set only after the apply call returns, so a call that throws leaves setup to
                    // be retried.
                    IsLicenseSetup = true;
                }
    }

    private static bool IsLicenseSetup;
    private static readonly object _SyncObject = new object();
    #endregion //EnsureLicensed
}
