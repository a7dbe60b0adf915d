// Stand-in for the ComponentOne-style reporting library (C1), which cannot be had here.
// The project only imports these two namespaces and calls nothing in them; each holds one
// empty public type so the import resolves.

namespace C1.C1Report
{
    /// <summary>Empty; present only so the namespace exists.</summary>
    public static class NamespaceMarker
    {
    }
}

namespace C1.Util
{
    /// <summary>Empty; present only so the namespace exists.</summary>
    public static class NamespaceMarker
    {
    }
}
