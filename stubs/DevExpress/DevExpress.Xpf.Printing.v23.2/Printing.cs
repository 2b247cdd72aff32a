// Stand-in for DevExpress WPF/Reporting 23.2 (commercial, not served), assembly
// DevExpress.Xpf.Printing.v23.2: reports, printing system, document preview and the report
// designer. A report holds its layout (loaded and saved as given), its parameters and data source,
// and the bands and labels a report built in code adds; building, showing, printing and exporting
// report documents is not part of the stand-in and throws NotSupportedException.
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/printing", "DevExpress.Xpf.Printing")]
[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/reports/userdesigner", "DevExpress.Xpf.Reports.UserDesigner")]

namespace DevExpress.XtraPrinting
{
    public enum ExportFormat { Pdf, Xls, Xlsx, Csv, Rtf, Docx, Html, Image }

    public delegate void PrintDocumentEventHandler(object sender, PrintDocumentEventArgs e);

    public class PrintDocumentEventArgs : EventArgs
    {
        public PrintDocumentEventArgs(System.Drawing.Printing.PrintDocument printDocument) { PrintDocument = printDocument; }
        public System.Drawing.Printing.PrintDocument PrintDocument { get; }
    }

    public class PdfExportOptions
    {
        public bool Compressed { get; set; } = true;
    }

    public class PrintPreviewOptions
    {
        public string DefaultFileName { get; set; } = "Document";
    }

    public class ExportOptions
    {
        public PrintPreviewOptions PrintPreview { get; } = new PrintPreviewOptions();
    }

    public class PrintingSystemBase
    {
        internal static Exception NoDocuments() => new NotSupportedException("Report documents are not part of the DevExpress stand-in.");
        public ExportOptions ExportOptions { get; } = new ExportOptions();
        public event PrintDocumentEventHandler StartPrint;
        public void ExportToPdf(string path) => throw NoDocuments();
        public void ExportToPdf(Stream stream) => throw NoDocuments();
        internal void OnStartPrint(System.Drawing.Printing.PrintDocument document) => StartPrint?.Invoke(this, new PrintDocumentEventArgs(document));
    }
}

namespace DevExpress.XtraReports.Parameters
{
    public class Parameter
    {
        public string Name { get; set; }
        public object Value { get; set; }
        public bool Visible { get; set; } = true;
    }

    public class ParameterCollection : Collection<Parameter> { }
}

namespace DevExpress.XtraReports.Security
{
    public enum ExecutionMode { Deny, Restricted, Unrestricted }

    public class ScriptPermissionManager
    {
        public ScriptPermissionManager(ExecutionMode executionMode) { ExecutionMode = executionMode; }
        public ExecutionMode ExecutionMode { get; }
        public static ScriptPermissionManager GlobalInstance { get; set; } = new ScriptPermissionManager(ExecutionMode.Deny);
    }
}

namespace DevExpress.XtraReports.UI
{
    using DevExpress.XtraPrinting;
    using DevExpress.XtraReports.Parameters;

    /// <summary>Report: its layout bytes, parameters and data source.</summary>
    public class XtraReport : IDisposable
    {
        byte[] layout = Array.Empty<byte>();
        public string Name { get; set; }
        public object DataSource { get; set; }
        public Collection<Band> Bands { get; } = new Collection<Band>();
        public ParameterCollection Parameters { get; } = new ParameterCollection();
        public PrintingSystemBase PrintingSystem { get; } = new PrintingSystemBase();

        static byte[] Read(Stream stream)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            return ms.ToArray();
        }

        public static XtraReport FromStream(Stream stream, bool loadState = true)
        {
            var report = new XtraReport();
            report.LoadLayoutFromXml(stream, loadState);
            return report;
        }
        public static XtraReport FromFile(string path, bool loadState = true)
        {
            using var stream = File.OpenRead(path);
            var report = FromStream(stream, loadState);
            report.Name = Path.GetFileNameWithoutExtension(path);
            return report;
        }
        /// <summary>
        /// Keeps the bytes as read, unparsed and with loadState ignored, unlike DevExpress, which
        /// builds the report's bands, parameters and data source from the layout; here Bands and
        /// Parameters stay as they were.
        /// </summary>
        public void LoadLayoutFromXml(Stream stream, bool loadState = true) => layout = Read(stream);
        /// <summary>
        /// Writes back the stored bytes unchanged, so a report built in code saves an empty layout,
        /// unlike DevExpress, which writes out the report's current bands and controls.
        /// </summary>
        public void SaveLayoutToXml(Stream stream) => stream.Write(layout, 0, layout.Length);
        public void SaveLayout(Stream stream) => stream.Write(layout, 0, layout.Length);

        public void CreateDocument(bool buildPagesInBackground = false) => throw PrintingSystemBase.NoDocuments();
        public void Print(string printerName = "") => throw PrintingSystemBase.NoDocuments();
        public void ExportToPdf(string path, PdfExportOptions options = null) => throw PrintingSystemBase.NoDocuments();
        public void ExportToPdf(Stream stream, PdfExportOptions options = null) => throw PrintingSystemBase.NoDocuments();
        public void ExportToXls(string path) => throw PrintingSystemBase.NoDocuments();
        public void ExportToXls(Stream stream) => throw PrintingSystemBase.NoDocuments();
        public void ExportToXlsx(string path) => throw PrintingSystemBase.NoDocuments();
        public void ExportToXlsx(Stream stream) => throw PrintingSystemBase.NoDocuments();
        public void ExportToCsv(string path) => throw PrintingSystemBase.NoDocuments();
        public void ExportToCsv(Stream stream) => throw PrintingSystemBase.NoDocuments();
        public void Dispose() { }
    }

    /// <summary>Report band: its height and the controls it holds.</summary>
    public abstract class Band
    {
        public float HeightF { get; set; }
        public Collection<XRControl> Controls { get; } = new Collection<XRControl>();
    }
    public class DetailBand : Band { }
    /// <summary>Detail report: its bands repeat for each item of the DataMember collection.</summary>
    public class DetailReportBand : Band
    {
        public string DataMember { get; set; }
        public Collection<Band> Bands { get; } = new Collection<Band>();
    }

    /// <summary>Report control: its text, format, bounds and expression bindings, as set.</summary>
    public class XRControl
    {
        public string Text { get; set; }
        public string TextFormatString { get; set; }
        public System.Drawing.RectangleF BoundsF { get; set; }
        public Collection<ExpressionBinding> ExpressionBindings { get; } = new Collection<ExpressionBinding>();
    }
    public class XRLabel : XRControl { }

    /// <summary>Binds a control property to an expression such as "[Campo]"; nothing evaluates it.</summary>
    public class ExpressionBinding
    {
        public ExpressionBinding(string propertyName, string expression) { PropertyName = propertyName; Expression = expression; }
        public string PropertyName { get; }
        public string Expression { get; }
    }
}

namespace DevExpress.Xpf.Printing
{
    using DevExpress.XtraPrinting;
    using DevExpress.XtraReports.UI;

    public static class PrintHelper
    {
        public static void Print(XtraReport report) => report.Print();
    }

    public class PreviewDocument
    {
        public string DefaultFileName { get; set; }
        public PrintingSystemBase PrintingSystem { get; set; }
    }

    public class ExportOptionsViewModel
    {
        public static ExportOptionsViewModel Create(PrintingSystemBase printingSystem, ExportFormat format, object owner) =>
            new ExportOptionsViewModel { PrintingSystem = printingSystem, Format = format };
        public PrintingSystemBase PrintingSystem { get; private set; }
        public ExportFormat Format { get; private set; }
        public string FileName { get; set; }
        public bool OpenFileAfterExport { get; set; }
    }

    /// <summary>Base of the preview controls: DocumentPreview is the model the preview shows.</summary>
    public class DocumentViewerControl : Control
    {
        public static readonly DependencyProperty DocumentPreviewProperty = DependencyProperty.Register("DocumentPreview", typeof(object), typeof(DocumentViewerControl));
        public object DocumentPreview { get => GetValue(DocumentPreviewProperty); set => SetValue(DocumentPreviewProperty, value); }
        public object DocumentSource { get; set; }
    }

    public class DocumentPreviewControl : DocumentViewerControl
    {
        protected PreviewDocument Document { get; } = new PreviewDocument { PrintingSystem = new PrintingSystemBase() };
        public virtual void Save() => throw new NotSupportedException("Report documents are not part of the DevExpress stand-in.");
        protected void Export(ExportOptionsViewModel options)
        {
            // Even a PDF export throws here, because PrintingSystemBase.ExportToPdf always throws,
            // unlike DevExpress, which writes the file in the chosen format.
            if (options.Format == ExportFormat.Pdf) options.PrintingSystem.ExportToPdf(options.FileName);
            else throw new NotSupportedException("Report documents are not part of the DevExpress stand-in.");
        }
    }

    public class DocumentPreview : DocumentViewerControl
    {
        public object Model { get; set; }
    }

    public class XtraReportPreviewModel
    {
        public XtraReportPreviewModel(XtraReport report) { Report = report; }
        public XtraReport Report { get; }
        protected PrintingSystemBase PrintingSystem => Report.PrintingSystem;
        protected virtual void Save(object parameter) => throw new NotSupportedException("Report documents are not part of the DevExpress stand-in.");
    }
}

namespace DevExpress.Xpf.Grid.Printing
{
    public static class PrintHelper
    {
        public static void Print(DevExpress.XtraReports.UI.XtraReport report) => report.Print();
    }
}

namespace DevExpress.Xpf.Reports.UserDesigner
{
    using DevExpress.XtraReports.UI;

    public interface IReportSerializer { }
    public interface IReportDesignerUI { }
    public interface IReportProvider
    {
        XtraReport GetReport();
    }

    public interface IReportStorage
    {
        bool CanCreateNew();
        bool CanOpen();
        XtraReport CreateNew();
        XtraReport CreateNewSubreport();
        string GetErrorMessage(Exception exception);
        XtraReport Load(string reportID, IReportSerializer designerReportSerializer);
        string Open(IReportDesignerUI designer);
        string Save(string reportID, IReportProvider reportProvider, bool saveAs, string reportTitle, IReportDesignerUI designer);
    }

    public class ReportDesignerViewBase : Control { }
    public class ReportDesignerClassicView : ReportDesignerViewBase { }

    /// <summary>Designer surface: holds the open report and the storage it saves through; no designer is drawn.</summary>
    public class ReportDesignerBase : Control, IReportProvider
    {
        public IReportStorage ReportStorage { get; set; }
        public XtraReport Report { get; private set; }
        public void OpenDocument(XtraReport report) => Report = report;
        public XtraReport GetReport() => Report;
    }

    public class ReportDesigner : ReportDesignerBase
    {
        public ReportDesignerViewBase View { get; set; }
    }
}
