/*
 * Declares a dispatch-only COM font interface exposing just its Name property, so calls go through
 * IDispatch by dispatch ID. Missing-documentation warnings stay off until the matching restore.
 */
#pragma warning disable 1591

namespace stdole
{
    
    
    /// <summary>
    /// With the GUID, TypeIdentifier lets the runtime treat this as equivalent to other assemblies'
    /// declarations of that interface.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("BEF6E003-A874-101A-8BBA-00AA00300CAB")]
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Reflection.DefaultMemberAttribute("Name")]
    public interface Font
    {
        
        /// <summary>
        /// Dispatch ID 0 makes Name the default value, matching DefaultMember.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(0)]
        string Name
        {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(0)]
            get;
            
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(0)]
            set;
        }
    }
}
#pragma warning restore 1591
