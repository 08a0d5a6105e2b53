/*
 * Holds named defaults: a reader name, on and off flags, and a null code array and null string.
 * IsEnabled is a mutable static field that starts true and is shared by all users.
 */
using System.Windows.Media.Media3D;

internal class ReaderDefaults
{
    public const string DefaultReaderName = "Reader3ds";
    public const string EmptyPrefix = "";
    public const bool DefaultFlagOff = false;
    public static bool IsEnabled = true;
    public const bool DefaultFlagOn = true;
    public static readonly int[] DefaultCodes = null;
    public const string NoDefault = null;

    public ReaderDefaults()
    {
    }
}
