/*
 * Reads and copies the Canvas attached Left and Top values of WPF elements, treating an unset
 * (NaN) coordinate as 0, and counts the children in nested panels. A position counts as present
 * only if a coordinate is non-zero after that substitution, so an element placed exactly at (0,0)
 * is reported as having no position.
 */
using System.Windows.Controls;
using System.Windows.Threading;

internal class CanvasHelper
{
    public static bool TryGetCanvasPosition(System.Windows.FrameworkElement element, out double left, out double top)
    {
        if (element == null)
        {
            left = top = 0.0;
            return false;
        }

        left = Canvas.GetLeft(element);
        top = Canvas.GetTop(element);
        left = double.IsNaN(left) ? 0.0 : left;
        top = double.IsNaN(top) ? 0.0 : top;

        // Example: Left unset (NaN) and Top 12 gives (0, 12) and true, while both unset gives (0,
        // 0) and false.
        return left != 0.0 || top != 0.0;
    }

    public static bool HasCanvasPosition(System.Windows.FrameworkElement element)
    {
        if (element == null)
        {
            return false;
        }

        double left = Canvas.GetLeft(element);
        double top = Canvas.GetTop(element);
        left = double.IsNaN(left) ? 0.0 : left;
        top = double.IsNaN(top) ? 0.0 : top;

        return left != 0.0 || top != 0.0;
    }

    public static void CopyCanvasPosition(System.Windows.FrameworkElement source, System.Windows.FrameworkElement target)
    {
        // The target keeps its own position when the source is null or sits at (0,0).
        if (TryGetCanvasPosition(source, out double x, out double y))
        {
            Canvas.SetLeft(target, x);
            Canvas.SetTop(target, y);
        }
    }

    public static int CountPanelChildren(Panel panel)
    {
        // Each direct child is counted, and every nested Panel adds its own children recursively.
        // Example: a panel with two children, one a panel holding three, gives 2 + 3 = 5.
        int count = panel.Children.Count;
        foreach (object child in panel.Children)
        {
            if (child is Panel childPanel)
            {
                count += CountPanelChildren(childPanel);
            }
        }

        return count;
    }
}
