// Stand-in for DevExpress WPF/Office 23.2 (commercial, not served), assembly
// DevExpress.Xpf.RichEdit.v23.2: the rich text editor, its bar items and the document server.
// A document is held as the bytes it was loaded from and saved back unchanged in the format it
// came in; reading, converting, mail merge and PDF/HTML export are document processing and throw
// NotSupportedException.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using DevExpress.XtraRichEdit;
using DevExpress.XtraRichEdit.API.Native;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/richedit", "DevExpress.Xpf.RichEdit")]

namespace DevExpress.XtraRichEdit
{
    public enum DocumentFormat { Undefined, PlainText, Rtf, Html, OpenXml, OpenDocument, Doc, Mht }

    public class MailMergeOpts
    {
        public object DataSource { get; set; }
        public bool ViewMergedData { get; set; }
        public int ActiveRecord { get; set; }
    }

    public class HtmlOpts
    {
        public bool EmbedImages { get; set; }
    }

    public class ExportOpts
    {
        public HtmlOpts Html { get; } = new HtmlOpts();
    }

    public class RichEditDocumentServerOptions
    {
        public MailMergeOpts MailMerge { get; } = new MailMergeOpts();
        public ExportOpts Export { get; } = new ExportOpts();
    }

    /// <summary>The document's bytes and the format they are in.</summary>
    public class DocumentContent
    {
        internal static Exception NoProcessing() => new NotSupportedException("Document processing is not part of the DevExpress stand-in.");
        public byte[] Bytes { get; private set; }
        public DocumentFormat Format { get; private set; } = DocumentFormat.Undefined;
        public Document Document { get; } = new Document();

        static DocumentFormat Detect(byte[] bytes)
        {
            if (bytes.Length >= 5 && Encoding.ASCII.GetString(bytes, 0, 5) == "{\\rtf") return DocumentFormat.Rtf;
            if (bytes.Length >= 2 && bytes[0] == 'P' && bytes[1] == 'K')
                return Encoding.ASCII.GetString(bytes, 0, Math.Min(bytes.Length, 100)).Contains("opendocument") ? DocumentFormat.OpenDocument : DocumentFormat.OpenXml;
            return DocumentFormat.Undefined;
        }

        public void Load(byte[] bytes, DocumentFormat format = DocumentFormat.Undefined)
        {
            Bytes = bytes;
            Format = format == DocumentFormat.Undefined ? Detect(bytes) : format;
        }
        public void Load(Stream stream, DocumentFormat format)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            Load(ms.ToArray(), format);
        }
        public void Clear() { Bytes = null; Format = DocumentFormat.Undefined; }

        public byte[] Save(DocumentFormat format)
        {
            if (Bytes == null || format != Format) throw NoProcessing();
            return Bytes;
        }
    }

    public class RichEditDocumentServer : IDisposable
    {
        readonly DocumentContent content = new DocumentContent();
        public RichEditDocumentServerOptions Options { get; } = new RichEditDocumentServerOptions();
        public Document Document => content.Document;
        public void LoadDocument(Stream stream, DocumentFormat format) => content.Load(stream, format);
        public void LoadDocument(string fileName, DocumentFormat format) => content.Load(File.ReadAllBytes(fileName), format);
        public MailMergeOptions CreateMailMergeOptions() => new MailMergeOptions();
        public void MailMerge(MailMergeOptions options, Stream targetStream, DocumentFormat format) => throw DocumentContent.NoProcessing();
        public void ExportToPdf(Stream stream) => throw DocumentContent.NoProcessing();
        public void ExportToPdf(Stream stream, DevExpress.XtraPrinting.PdfExportOptions options) => throw DocumentContent.NoProcessing();
        public void ExportToPdf(string fileName) => throw DocumentContent.NoProcessing();
        public void Dispose() { }
    }
}

namespace DevExpress.XtraRichEdit.API.Native
{
    public enum MergeMode { NewParagraph, NewSection, JoinTables }

    public class MailMergeOptions
    {
        public int FirstRecordIndex { get; set; }
        public int LastRecordIndex { get; set; } = -1;
        public MergeMode MergeMode { get; set; }
    }

    public class SectionPage
    {
        public DevExpress.Drawing.Printing.DXPaperKind PaperKind { get; set; } = DevExpress.Drawing.Printing.DXPaperKind.A4;
    }

    public class Section
    {
        public SectionPage Page { get; } = new SectionPage();
    }

    public class SectionCollection : List<Section> { }

    public class DocumentRange { }

    public class Document
    {
        /// <summary>
        /// Always one section with A4 paper, whatever was loaded, and setting PaperKind leaves the
        /// saved bytes unchanged, unlike DevExpress, where Sections reflect the document.
        /// </summary>
        public SectionCollection Sections { get; } = new SectionCollection { new Section() };
        public DocumentRange Range { get; } = new DocumentRange();
        public string GetText(DocumentRange range) => throw DocumentContent.NoProcessing();
    }
}

namespace DevExpress.XtraRichEdit.Model
{
    public class DocumentModel
    {
        internal DocumentModel(DocumentContent content) { Content = content; }
        public DocumentContent Content { get; }
    }
}

namespace DevExpress.XtraRichEdit.Export
{
    using DevExpress.XtraRichEdit.Export.Html;

    public class HtmlDocumentExporterOptions
    {
        public ExportRootTag ExportRootTag { get; set; }
        public CssPropertiesExportType CssPropertiesExportType { get; set; }
        public bool EmbedImages { get; set; }
    }
}

namespace DevExpress.XtraRichEdit.Export.Html
{
    public enum ExportRootTag { Html, Body }
    public enum CssPropertiesExportType { Style, Link, Inline }

    public class HtmlExporter
    {
        /// <summary>
        /// Both arguments are dropped and Export always throws, unlike DevExpress, which exports
        /// the model as HTML.
        /// </summary>
        public HtmlExporter(DevExpress.XtraRichEdit.Model.DocumentModel model, DevExpress.XtraRichEdit.Export.HtmlDocumentExporterOptions options) { }
        public string Export() => throw DocumentContent.NoProcessing();
    }
}

namespace DevExpress.Xpf.RichEdit
{
    public enum DocumentMeasurementUnit { Document, Inch, Millimeter, Centimeter, Point }

    public class MeasurementOptions : DependencyObject
    {
        public DocumentMeasurementUnit SystemOfMeasurement { get; set; }
    }

    public class RichEditDocumentServerOptions : DependencyObject
    {
        public MeasurementOptions Measurement { get; set; } = new MeasurementOptions();
    }

    /// <summary>Editor of one document; ContentChanged and DocumentLoaded follow LoadDocument and CreateNewDocument.</summary>
    public class RichEditControl : Control
    {
        readonly DocumentContent content = new DocumentContent();
        public RichEditControl() { Model = new DevExpress.XtraRichEdit.Model.DocumentModel(content); }
        public RichEditDocumentServerOptions Options { get; set; } = new RichEditDocumentServerOptions();
        /// <summary>
        /// Stored only; nothing here reads it, unlike DevExpress, where it stops the user editing
        /// the document.
        /// </summary>
        public bool ReadOnly { get; set; }
        public Document Document => content.Document;
        public DevExpress.XtraRichEdit.Model.DocumentModel Model { get; }
        public event EventHandler DocumentLoaded;
        public event EventHandler ContentChanged;

        void Loaded_()
        {
            DocumentLoaded?.Invoke(this, EventArgs.Empty);
            ContentChanged?.Invoke(this, EventArgs.Empty);
        }
        public void LoadDocument(byte[] buffer) { content.Load(buffer); Loaded_(); }
        public void LoadDocument(byte[] buffer, DocumentFormat format) { content.Load(buffer, format); Loaded_(); }
        public void LoadDocument(Stream stream, DocumentFormat format) { content.Load(stream, format); Loaded_(); }
        /// <summary>
        /// Leaves no bytes, so any later SaveDocument throws, unlike DevExpress, where a new empty
        /// document can be saved in any format.
        /// </summary>
        public void CreateNewDocument() { content.Clear(); Loaded_(); }
        public byte[] SaveDocument(DocumentFormat format) => content.Save(format);
        public void SaveDocument(Stream stream, DocumentFormat format) { var b = content.Save(format); stream.Write(b, 0, b.Length); }
    }
}

namespace DevExpress.Xpf.RichEdit.UI
{
    public class PaperKindBarListItem : DevExpress.Xpf.Bars.BarListItem { }
    public class GalleryStyleItem : DevExpress.Xpf.Bars.BarItem { }
    public class InsertMergeFieldsBarSubItem : DevExpress.Xpf.Bars.BarSubItem { }
}
