/// <summary>
/// Runs the reader's mesh work items (normal calculation, transform updates). Each item runs at
/// once on the reader's thread: the items share mesh nodes (one mesh can be queued twice, and
/// instances copy its geometry while the file is still read), so they are never run side by side.
/// Reset and WaitForAll therefore find no pending work.
/// </summary>
class ModelOptimizer
{
    public static bool IsSupported
    {
        get { return true; }
    }

    public void Reset()
    {
    }

    public void QueueWork(WorkItem.WorkItemCallback callback, object state, int weight)
    {
        callback(new WorkItem(state));
    }

    public void WaitForAll()
    {
    }
}

class WorkItem
{
    public delegate void WorkItemCallback(WorkItem workItem);

    public readonly object State;

    public WorkItem(object state)
    {
        State = state;
    }
}
