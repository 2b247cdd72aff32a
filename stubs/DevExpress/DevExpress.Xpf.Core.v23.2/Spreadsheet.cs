// Stand-in for DevExpress Spreadsheet 23.2 (commercial, not served): a workbook of cells held in
// memory. Reading and writing spreadsheet files is document processing and is not part of the
// stand-in: LoadDocument and SaveDocument throw NotSupportedException.
using System;
using System.Collections.Generic;
using System.IO;

namespace DevExpress.Spreadsheet
{
    public enum DocumentFormat { Undefined, Xls, Xlsx, Csv }

    public class SpreadsheetImageSource
    {
        SpreadsheetImageSource(byte[] data) { Data = data; }
        public byte[] Data { get; }
        public static SpreadsheetImageSource FromStream(Stream stream)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            return new SpreadsheetImageSource(ms.ToArray());
        }
    }

    public class SpreadsheetFont
    {
        public bool Bold { get; set; }
        public System.Drawing.Color Color { get; set; }
    }

    public class Cell
    {
        public object Value { get; set; }
        public System.Drawing.Color FillColor { get; set; }
        public SpreadsheetFont Font { get; } = new SpreadsheetFont();
    }

    public class CellRange
    {
        public CellRange(string reference) { Reference = reference; }
        public string Reference { get; }
    }

    public class CellCollection
    {
        readonly Dictionary<string, Cell> cells = new(StringComparer.OrdinalIgnoreCase);
        public Cell this[string reference]
        {
            get
            {
                if (!cells.TryGetValue(reference, out var cell)) cells[reference] = cell = new Cell();
                return cell;
            }
        }
    }

    public class RowCollection
    {
        public int InsertedRows { get; private set; }
        /// <summary>
        /// Only adds count to InsertedRows and moves no cells, unlike DevExpress, where rows
        /// inserted at index push the cells below them down.
        /// </summary>
        public void Insert(int index, int count) => InsertedRows += count;
    }

    public class Picture
    {
        public SpreadsheetImageSource Image { get; set; }
        public CellRange Range { get; set; }
    }

    public class PictureCollection : List<Picture>
    {
        /// <summary>
        /// lockAspectRatio is ignored and the picture is only listed, unlike DevExpress, which
        /// places the image over the range.
        /// </summary>
        public Picture AddPicture(SpreadsheetImageSource source, CellRange range, bool lockAspectRatio)
        {
            var picture = new Picture { Image = source, Range = range };
            Add(picture);
            return picture;
        }
    }

    public class Worksheet
    {
        public CellCollection Cells { get; } = new CellCollection();
        public RowCollection Rows { get; } = new RowCollection();
        public PictureCollection Pictures { get; } = new PictureCollection();
        public List<CellRange> MergedCells { get; } = new List<CellRange>();
        public CellRange Range(string reference) => new CellRange(reference);
        public void MergeCells(CellRange range) => MergedCells.Add(range);
    }

    public class WorksheetCollection : List<Worksheet> { }

    public class Workbook : IDisposable
    {
        public WorksheetCollection Worksheets { get; } = new WorksheetCollection { new Worksheet() };
        static Exception NoFiles() => new NotSupportedException("Spreadsheet files are not part of the DevExpress stand-in.");
        public void LoadDocument(string fileName, DocumentFormat format) => throw NoFiles();
        public void LoadDocument(Stream stream, DocumentFormat format) => throw NoFiles();
        public void LoadDocument(byte[] buffer, DocumentFormat format) => throw NoFiles();
        public byte[] SaveDocument(DocumentFormat format) => throw NoFiles();
        public void Dispose() { }
    }
}
