// Stand-in for Telerik UI for WPF: namespaces that 020 imports without taking a type from them.
namespace Telerik.Windows.Controls.Input { internal static class NamespaceMarker { } }
namespace Telerik.Windows.Data { internal static class NamespaceMarker { } }
namespace Telerik.Windows.DragDrop { internal static class NamespaceMarker { } }
