// Stand-in for DevExpress WPF PDF Viewer 23.2 (commercial, not served), assembly
// DevExpress.Xpf.PdfViewer.v23.2: the viewer control holds the document it is given; it does not
// render PDF.
using System.Windows;
using System.Windows.Controls;

namespace DevExpress.Xpf.PdfViewer
{
    public class PdfViewerControl : Control
    {
        public static readonly DependencyProperty DocumentSourceProperty = DependencyProperty.Register("DocumentSource", typeof(object), typeof(PdfViewerControl));
        public object DocumentSource { get => GetValue(DocumentSourceProperty); set => SetValue(DocumentSourceProperty, value); }
    }
}
