// Stand-in for the DevExpress namespaces that Telmevio.Controls imports but takes no type from (DevExpress WinForms, not served):
// DevExpress.Utils.Menu, DevExpress.XtraBars and DevExpress.Utils.Drawing. A namespace exists in an assembly only
// through a type, so each holds one internal marker type.
namespace DevExpress.Utils.Menu
{
    internal static class NamespaceMarker
    {
    }
}

namespace DevExpress.XtraBars
{
    internal static class NamespaceMarker
    {
    }
}

namespace DevExpress.Utils.Drawing
{
    internal static class NamespaceMarker
    {
    }
}
