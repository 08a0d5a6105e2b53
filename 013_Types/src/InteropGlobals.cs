internal static partial class InteropGlobals
{
	// Revision of this host; the plugin loader accepts an IPbPluginSVNVersion plugin only when it reports the same.
	internal static readonly char[] SvnRevision = "8800000".ToCharArray();
}
