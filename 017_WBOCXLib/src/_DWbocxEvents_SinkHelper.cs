/*
 * Implements _DWbocxEvents as a sink object with no generated class interface, and keeps a public
 * cookie field that its constructor sets to zero.
 */
namespace WBOCXLib
{
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.None)]
    public sealed class _DWbocxEvents_SinkHelper : _DWbocxEvents
    {
        public int m_dwCookie;

        // Methods
        internal _DWbocxEvents_SinkHelper()
        {
            this.m_dwCookie = 0;
        }
    }
}
