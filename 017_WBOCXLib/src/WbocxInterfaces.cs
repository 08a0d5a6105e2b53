namespace WBOCXLib
{
    // The control's event interface, its coclass interface and the event-provider interface that
    // WbocxClass and the event helpers name; no code here raises or handles an event.
    public interface _DWbocxEvents
    {
    }

    public interface Wbocx
    {
    }

    public interface _DWbocxEvents_Event
    {
    }
}
