/*
 * Adds stand-alone, pro and duration values to LicenseBase. After the base class parses asy,
 * ParseFlags reads bit 16 as stand-alone and bit 32 as pro, then reduces asy to its low four bits.
 * An asy of 0 or below, or 127, means no flags and enables everything, the same state the
 * date-based constructor sets.
 */
using System;

internal class ExtendedLicense : LicenseBase
{
    protected bool hasFlags;
    protected bool isStandAlone;
    protected bool isPro;
    protected int rawFlags;
    protected int duration;
    private const int StandAloneFlag = 16;
    private const int ProFlag = 32;
    private const int FlagsMask = 15;
    private const int AllFlagsValue = 15;

    public bool IsStandAlone => isStandAlone;

    public bool IsPro => isPro;

    public int Duration => duration;

    public ExtendedLicense(string licenseKey, int quota, string edition)
        : base(licenseKey, quota, edition)
    {
    }

    public ExtendedLicense(DateTime date, int duration)
        : base(date)
    {
        this.duration = duration;
        hasFlags = false;
        isStandAlone = true;
        isPro = true;
        rawFlags = -1;
    }

    protected override void ParseFlags(string text)
    {
        base.ParseFlags(text);

        // Example: asy 53 gives 53&16=16 (stand-alone), 53&32=32 (pro) and 53&15=5, so asy becomes
        // 5.
        if (asy <= 0 || asy == 127)
        {
            hasFlags = false;
            isStandAlone = true;
            isPro = true;
            rawFlags = -1;
        }
        else
        {
            hasFlags = true;
            isStandAlone = (asy & 16) != 0;
            isPro = (asy & 32) != 0;
            rawFlags = asy & 15;
            // When all four low bits are set, asy becomes 127, the no-flags value, but hasFlags
            // stays true.
            if (rawFlags == 15)
            {
                asy = 127;
                return;
            }

            asy = rawFlags;
        }
    }
}
