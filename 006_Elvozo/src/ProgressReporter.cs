/*
 * Raises ProgressChanged with overall percentages. Each local percent is mapped through a
 * ProgressRegion, either the 0–100 default or named regions from AddRegion. Reports that move less
 * than ReportThreshold from the last one raised are dropped. Every Report overload ends in the
 * four-argument version, and those without a percent report 100. Nothing happens while there are
 * no subscribers. A typical run calls AddRegion for each phase, then SelectStartRegion, then
 * Report with a region name or after SetCurrentRegion. lastPercent is shared across all regions.
 */
using System;
using System.Collections.Generic;
using System.Windows.Threading;

internal class ProgressReporter
{
    private ProgressRegion defaultRegion;
    private Dictionary<string, ProgressRegion> regions;
    /// <summary>
    /// The last overall percent raised, or -1 when none has been raised since construction or
    /// SelectStartRegion.
    /// </summary>
    private int lastPercent;
    /// <summary>
    /// When null, reports without a region name use defaultRegion.
    /// </summary>
    private ProgressRegion currentRegion;
    private int reportThreshold;
    private bool hasSubscribers;
    private object userState;
    private System.ComponentModel.ProgressChangedEventHandler progressChanged;

    public int ReportThreshold { get => reportThreshold; set => reportThreshold = value; }

    public bool HasSubscribers { get => hasSubscribers; private set => hasSubscribers = value; }

    public object UserState { get => userState; set => userState = value; }

    private event System.ComponentModel.ProgressChangedEventHandler ProgressChangedInternal
    {
        // Lock-free add: combine with the handler just read and publish it only if the field still
        // holds that handler. Otherwise retry with the value another thread stored.
        add
        {
            System.ComponentModel.ProgressChangedEventHandler eventHandler = progressChanged;
            System.ComponentModel.ProgressChangedEventHandler comparand;
            do
            {
                comparand = eventHandler;
                System.ComponentModel.ProgressChangedEventHandler newHandler = (System.ComponentModel.ProgressChangedEventHandler)Delegate.Combine(comparand, value);
                eventHandler = System.Threading.Interlocked.CompareExchange(ref progressChanged, newHandler, comparand);
            } while (eventHandler != comparand);
        }
        remove
        {
            System.ComponentModel.ProgressChangedEventHandler eventHandler = progressChanged;
            System.ComponentModel.ProgressChangedEventHandler comparand;
            do
            {
                comparand = eventHandler;
                System.ComponentModel.ProgressChangedEventHandler newHandler = (System.ComponentModel.ProgressChangedEventHandler)Delegate.Remove(comparand, value);
                eventHandler = System.Threading.Interlocked.CompareExchange(ref progressChanged, newHandler, comparand);
            } while (eventHandler != comparand);
        }
    }

    public event System.ComponentModel.ProgressChangedEventHandler ProgressChanged
    {
        add
        {
            ProgressChangedInternal += value;
            HasSubscribers = true;
        }
        remove
        {
            ProgressChangedInternal -= value;
            // Delegate.Remove returns null once the last handler is gone, which is when the
            // subscriber flag is cleared.
            if (progressChanged == null || progressChanged.GetInvocationList().Length == 0)
            {
                HasSubscribers = false;
            }
        }
    }

    public ProgressReporter()
    {
        // Reports must move at least 5 percentage points to be raised, apart from the first 0 and
        // the final 100.
        ReportThreshold = 5;
        lastPercent = -1;
        defaultRegion = new ProgressRegion();
        defaultRegion.Name = "Default";
        defaultRegion.MinPercent = 0;
        defaultRegion.MaxPercent = 100;
    }

    public void AddRegion(string name, int minPercent, int maxPercent)
    {
        if (regions == null)
        {
            regions = new Dictionary<string, ProgressRegion>();
        }

        ProgressRegion region = new ProgressRegion();
        region.Name = name;
        region.MinPercent = minPercent;
        region.MaxPercent = maxPercent;
        // Indexer assignment replaces an existing region of the same name instead of throwing.
        regions[name] = region;
    }

    public void ClearRegions()
    {
        regions = null;
        currentRegion = null;
    }

    public void SetCurrentRegion(string name)
    {
        currentRegion = GetRegion(name);
    }

    public void Report(int percent)
    {
        Report(null, percent, null, string.Empty);
    }

    public void Report(int percent, object state)
    {
        Report(null, percent, state, string.Empty);
    }

    public void Report(object sender, int percent, object state)
    {
        Report(sender, percent, state, string.Empty);
    }

    public void Report(int percent, string regionName)
    {
        Report(null, percent, null, regionName);
    }

    public void Report(int percent, object state, string regionName)
    {
        Report(null, percent, state, regionName);
    }

    public void Report(object sender, int percent, object state, string regionName)
    {
        // Returning here also leaves lastPercent untouched, so threshold tracking starts fresh for
        // later subscribers.
        if (!HasSubscribers)
        {
            return;
        }

        ProgressRegion region;
        if (string.IsNullOrEmpty(regionName))
        {
            // An empty or null name uses the current region, or the full 0–100 default if none is
            // set.
            region = currentRegion ?? defaultRegion;
        }
        else
        {
            region = GetRegion(regionName);
        }

        ReportToRegion(sender, percent, state, region);
    }

    public void Report()
    {
        Report(null, 100, null, string.Empty);
    }

    public void Report(object sender)
    {
        Report(sender, 100, null, string.Empty);
    }

    public void Report(string regionName)
    {
        Report(null, 100, null, regionName);
    }

    public void Report(object sender, string regionName)
    {
        Report(sender, 100, null, regionName);
    }

    public void Report(object sender, object state, string regionName)
    {
        Report(sender, 100, state, regionName);
    }

    public void SelectStartRegion()
    {
        lastPercent = -1;
        // This takes the first region in dictionary order whose MinPercent is 0. If none starts at
        // 0, currentRegion keeps its previous value.
        if (regions != null && regions.Count > 0)
        {
            foreach (ProgressRegion value in regions.Values)
            {
                if (value.MinPercent == 0)
                {
                    currentRegion = value;
                    break;
                }
            }
        }
        else
        {
            currentRegion = defaultRegion;
        }
    }

    private void ReportToRegion(object sender, int percent, object state, ProgressRegion region)
    {
        if (region == null)
        {
            return;
        }

        int scaledPercent = region.ScaleToPercent(percent);
        // Example with threshold 5 and last 40: 43 is dropped and 45 is raised. A first 0 is
        // raised although |0-(-1)| is only 1, and 100 is raised after 98 even though the step is
        // 2. Drops of 5 or more are raised too.
        if (System.Math.Abs(scaledPercent - lastPercent) >= ReportThreshold || (scaledPercent == 0 && lastPercent == -1) || (scaledPercent == 100 && lastPercent < 100))
        {
            lastPercent = scaledPercent;
            // Handlers run synchronously on the thread that called Report.
            progressChanged?.Invoke(sender, new System.ComponentModel.ProgressChangedEventArgs(scaledPercent, state));
        }
    }

    private ProgressRegion GetRegion(string name)
    {
        // regions stays null until AddRegion runs or after ClearRegions, and then this lookup
        // throws NullReferenceException rather than the undefined-region exception.
        if (!regions.ContainsKey(name))
        {
            throw new Exception($"Progress region '{name}' is not defined. Call AddProgressRegion before using this region");
        }

        return regions[name];
    }

    public delegate void ProgressPercentHandler(int percent);
}
