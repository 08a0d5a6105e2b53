/*
 * Checks whether doubles and WPF sizes are finite, or finite and strictly positive.
 */
using System.Windows;
using System.Windows.Media.Media3D;

internal static class NumberValidator
{
    public static bool IsFiniteNumber(double d)
    {
        return !(double.IsNaN(d) || double.IsInfinity(d));
    }

    public static bool IsPositiveFiniteNumber(double d)
    {
        if (double.IsNaN(d) || double.IsInfinity(d))
            return false;

        // Zero fails this check, so a size with any zero dimension is rejected. Negative zero also
        // fails, because it compares equal to zero.
        return (d > 0);
    }

    public static bool IsPositiveSize3D(Size3D size)
    {
        return IsPositiveFiniteNumber(size.X) && IsPositiveFiniteNumber(size.Y) && IsPositiveFiniteNumber(size.Z);
    }

    public static bool IsPositiveSize(Size size)
    {
        return IsPositiveFiniteNumber(size.Width) && IsPositiveFiniteNumber(size.Height);
    }
}
