// Stand-in for the licensing runtime that the 3ds reader (006_Elvozo) is built against and that can't be had here:
// LicenseGuard2, AbLicenseInfo, LicenseBase and the marker type cb, with only the members their callers use.
// It answers as a licence service that always refuses: no licence key, embedded licence, setting or date is ever
// accepted, so LicenseGuard2.LicenseInfo stays null (Reader3ds.ReadFile and GetXaml return null), CheckLicense
// throws, and the assembly licence found by the lookup has no rights (TgaReader refuses TGA files).
using System;
using System.ComponentModel;
using System.Reflection;
using Ab.Common.Licensing;

internal static class LicenseGuard2
{
    /// <summary>
    /// The granted licence; no licence is ever granted.
    /// </summary>
    public static AbLicenseInfo LicenseInfo
    {
        get { return null; }
    }

    /// <summary>
    /// What the licence lookup found for the assembly: null before a lookup, afterwards a licence without rights.
    /// </summary>
    public static AbAdvancedLicenseInfo AssemblyLicense { get; private set; }

    /// <summary>
    /// Stored only; it grants nothing.
    /// </summary>
    public static bool IsProVersion { get; set; }

    public static void ApplyLicenseKey(Type licensedType, object instance, string licenseKey)
    {
        Refuse();
    }

    public static void ApplyEmbeddedLicense(Type licensedType, object instance, Assembly licenseAssembly)
    {
        Refuse();
    }

    public static void CheckLicense()
    {
        throw new LicenseException(typeof(Elvozo.Reader3ds), null, "No valid licence for Elvozo.Reader3ds.");
    }

    private static void Refuse()
    {
        AssemblyLicense = new AbAdvancedLicenseInfo();
    }
}

/// <summary>
/// Base class of the runtime's licences.
/// </summary>
internal abstract class LicenseBase : License
{
    private readonly string licenseKey;

    /// <summary>
    /// The flags read from the licence; this stand-in reads no licence, so they stay 0.
    /// </summary>
    protected int asy;

    protected LicenseBase(string licenseKey, int quota, string edition)
    {
        this.licenseKey = licenseKey;
    }

    protected LicenseBase(DateTime date)
    {
    }

    public override string LicenseKey
    {
        get { return licenseKey; }
    }

    public override void Dispose()
    {
    }

    protected virtual void ParseFlags(string text)
    {
    }
}

/// <summary>
/// Marker type of the runtime; ExceptionDispatcher looks for its exception handler in this type's namespace.
/// </summary>
internal class cb
{
}

namespace Ab.Common.Licensing
{
    /// <summary>
    /// Information about the current licence.
    /// </summary>
    public abstract class AbLicenseInfo : ICloneable
    {
        internal AbLicenseInfo()
        {
        }

        internal AbLicenseInfo(LicenseBase license)
        {
        }

        public object Clone()
        {
            return MemberwiseClone();
        }
    }
}
