// Stand-in for the DevComponents DotNetBar suite, written from its callers in this tree:
// namespaces that callers import but take no type from.
namespace DevComponents.DotNetBar.Layout { internal static class NamespaceMarker { } }
namespace DevComponents.Editors.Enum { internal static class NamespaceMarker { } }
