/*
 * Checks how ExtendedLicense splits an integer of flags into its two edition flags and a
 * remainder, and that the dated constructor keeps its duration.
 */
using System;
using Xunit;

// The flag rules of the reader's extended licence (bit 16 stand-alone, bit 32 professional).
public class ExtendedLicenseTests
{
    private class FlagsProbe : ExtendedLicense
    {
        public FlagsProbe() : base("", 0, "") { }

        /// <summary>
        /// Writes the flags straight into the inherited field asy, runs ParseFlags and returns what
        /// it leaves in asy as the remainder.
        /// </summary>
        public int Parse(int flags)
        {
            asy = flags;
            ParseFlags("");
            return asy;
        }
    }

    /// <summary>
    /// For 53 (32 + 16 + 5) both flags are expected with 5 left; zero flags are expected to give
    /// both editions.
    /// </summary>
    [Theory]
    [InlineData(53, true, true, 5)]
    [InlineData(16, true, false, 0)]
    [InlineData(33, false, true, 1)]
    [InlineData(47, false, true, 127)]
    [InlineData(0, true, true, 0)]
    [InlineData(127, true, true, 127)]
    public void FlagsGiveEditionAndRemainder(int flags, bool standAlone, bool pro, int remainder)
    {
        var license = new FlagsProbe();

        Assert.Equal(remainder, license.Parse(flags));
        Assert.Equal(standAlone, license.IsStandAlone);
        Assert.Equal(pro, license.IsPro);
    }

    [Fact]
    public void DatedLicenseKeepsItsDuration()
    {
        var license = new ExtendedLicense(new DateTime(2020, 1, 1), 30);

        Assert.Equal(30, license.Duration);
        Assert.True(license.IsStandAlone && license.IsPro);
    }
}
