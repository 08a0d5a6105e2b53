/*
 * Describes one slice of overall progress, from MinPercent to MaxPercent. Setting either percent
 * also sets MinValue or MaxValue to that percent divided by 100. ScaleToPercent maps a local 0–100
 * percent into the slice and clamps the result to 0–100. PercentToFraction maps it back.
 */
using System;

internal class ProgressRegion
{
    private string name;
    private int minPercent;
    private int maxPercent;
    private double minValue;
    private double maxValue;

    public string Name { get => name; set => name = value; }

    public int MinPercent
    {
        get => minPercent;
        set
        {
            minPercent = value;
            MinValue = (double)minPercent / 100.0;
        }
    }

    public int MaxPercent
    {
        get => maxPercent;
        set
        {
            maxPercent = value;
            MaxValue = (double)maxPercent / 100.0;
        }
    }

    public double MinValue { get => minValue; private set => minValue = value; }

    public double MaxValue { get => maxValue; private set => maxValue = value; }

    public double ValueSpan => MaxValue - MinValue;

    public double PercentSpan => (double)(MaxPercent - MinPercent);

    public int ScaleToPercent(int percent)
    {
        // Example: with Min 20 and Max 60, ValueSpan is 0.4, so a local 50 gives 20 + 20 = 40.
        // Convert.ToInt32 rounds halves to even.
        int scaledPercent = MinPercent + Convert.ToInt32((double)percent * ValueSpan);
        if (scaledPercent < 0)
        {
            scaledPercent = 0;
        }
        else if (scaledPercent > 100)
        {
            scaledPercent = 100;
        }

        return scaledPercent;
    }

    public double ScaleToValue(double value)
    {
        // The result is clamped to 0–100 even though it is a fraction. Example: MinValue 0.2, span
        // 0.4 and value 0.5 give 0.4.
        double scaledValue = MinValue + value * ValueSpan;
        if (scaledValue < 0.0)
        {
            scaledValue = 0.0;
        }
        else if (scaledValue > 100.0)
        {
            scaledValue = 100.0;
        }

        return scaledValue;
    }

    public int PercentToFraction(int percent)
    {
        // Example: with Min 20 and Max 60, an overall 40 gives (40-20)/0.4 = 50. If Min equals
        // Max, ValueSpan is 0, and the infinite or NaN quotient makes Convert.ToInt32 throw
        // OverflowException.
        return Convert.ToInt32((double)(percent - MinPercent) / ValueSpan);
    }
}
