// Stand-in for the namespaces of the TSpdf PDF API that telsaNo imports but takes no type
// from. A namespace only exists in an assembly that holds a type in it, hence one empty internal
// class in each.
namespace TSpdf.Kernel.Pdf { internal static class NamespaceHolder { } }
namespace TSpdf.Kernel.Pdf.Annot { internal static class NamespaceHolder { } }
namespace TSpdf.Layout.Font { internal static class NamespaceHolder { } }
