/*
 * A License that keeps the key, quota and edition given to its constructor, plus a helper that
 * reduces a string to a short numeric code. Dispose does nothing because nothing here needs
 * releasing.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Runtime.CompilerServices;

internal class ProductLicense : License
{
    private string licenseKey;
    private int quota;
    private string edition;

    public ProductLicense(string licenseKey, int quota, string edition)
    {
        this.licenseKey = licenseKey;
        this.quota = quota;
        this.edition = edition;
    }

    public override string LicenseKey => licenseKey;

    public string Edition => edition;

    public int Quota => quota;

    public override void Dispose()
    {
    }

    public static string ComputeShortHash(string text)
    {
        // Null text gives "0". Other text yields the absolute value of the hash modulo 1000, which
        // is always 0 to 999, as invariant-culture text.
        int num = ((text != null) ? ComputeHash(text) : 0);
        num = Math.Abs(num % 1000);
        return num.ToString(CultureInfo.InvariantCulture);
    }

    private static int ComputeHash(string text)
    {
        // Each step computes num*33 XOR the character, since + binds tighter than ^. Overflow
        // wraps in unchecked arithmetic. Example: "" keeps 5381, which gives the short code "381".
        int num = 5381;
        for (int i = 0; i < text.Length; i++)
        {
            int num2 = text[i];
            num = (num << 5) + num ^ num2;
        }

        return num;
    }
}
