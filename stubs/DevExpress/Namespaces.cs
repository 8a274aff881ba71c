// Stand-in for DevExpress namespaces (DevExpress WinForms) that the program's C# files name in their using
// lines but take no type from: each namespace is declared by one internal note, so the using lines resolve.
namespace DevExpress.XtraBars.Docking { internal static class NamespaceNote { } }
namespace DevExpress.XtraEditors.Popup { internal static class NamespaceNote { } }
namespace DevExpress.XtraEditors.DXErrorProvider { internal static class NamespaceNote { } }
namespace DevExpress.XtraSplashScreen { internal static class NamespaceNote { } }
namespace DevExpress.Data.Linq { internal static class NamespaceNote { } }
