// Stand-in for the Excel file library: written from the calls the program makes, not the maker's
// library. A book of sheets, cells, styles, rows, columns and merged ranges, saved as a real
// .xls or .xlsx file by NPOI. Sizes are in twips, as the program passes them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using NPOI.XSSF.UserModel;

namespace C1.C1Excel
{
    public enum CompatibilityMode { Excel97, Excel2003, Excel2007 }

    /// <summary>
    /// This stub's style holds only a back color and a number format, and Save writes only those
    /// two. The library's XLStyle also carries font, alignment, borders and more.
    /// </summary>
    public class XLStyle
    {
        public XLStyle(C1XLBook book) { Book = book; }
        internal C1XLBook Book;
        public Color BackColor { get; set; } = Color.Empty;
        public string Format { get; set; } = "";
        internal bool IsEmpty { get { return BackColor.IsEmpty && string.IsNullOrEmpty(Format); } }
    }

    public class XLCell
    {
        private readonly XLSheet _sheet;
        private XLStyle _style;
        internal XLCell(XLSheet sheet) { _sheet = sheet; }

        public object Value { get; set; }

        /// <summary>The cell's style; a cell without one gets an empty style of its own when asked.</summary>
        public XLStyle Style { get { return _style ?? (_style = new XLStyle(_sheet.Book)); } set { _style = value; } }
        internal XLStyle OwnStyle { get { return _style; } }
    }

    public class XLRow
    {
        public int Height { get; set; } = -1;
        public bool Visible { get; set; } = true;
    }

    public class XLColumn
    {
        public int Width { get; set; } = -1;
        public bool Visible { get; set; } = true;
        public XLStyle Style { get; set; }
    }

    public class XLCellRange
    {
        public XLCellRange(int rowFrom, int rowTo, int colFrom, int colTo) { RowFrom = rowFrom; RowTo = rowTo; ColumnFrom = colFrom; ColumnTo = colTo; }
        internal int RowFrom, RowTo, ColumnFrom, ColumnTo;
        public override bool Equals(object obj)
        {
            var r = obj as XLCellRange;
            return r != null && r.RowFrom == RowFrom && r.RowTo == RowTo && r.ColumnFrom == ColumnFrom && r.ColumnTo == ColumnTo;
        }
        public override int GetHashCode() { return RowFrom ^ RowTo << 8 ^ ColumnFrom << 16 ^ ColumnTo << 24; }
    }

    public class XLVectorCollection<T> : IEnumerable<T> where T : new()
    {
        internal readonly List<T> Items = new List<T>();
        public int Count { get { return Items.Count; } }
        public T this[int index] { get { while (Items.Count <= index) Items.Add(new T()); return Items[index]; } }
        public void Add(T item) { Items.Add(item); }
        public IEnumerator<T> GetEnumerator() { return Items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return Items.GetEnumerator(); }
    }

    public class XLRowCollection : XLVectorCollection<XLRow> { }
    public class XLColumnCollection : XLVectorCollection<XLColumn> { }

    public class XLCellRangeCollection : IEnumerable<XLCellRange>
    {
        private readonly List<XLCellRange> _items = new List<XLCellRange>();
        public void Add(XLCellRange range) { _items.Add(range); }
        public bool Contains(XLCellRange range) { return _items.Contains(range); }
        public int Count { get { return _items.Count; } }
        public IEnumerator<XLCellRange> GetEnumerator() { return _items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return _items.GetEnumerator(); }
    }

    public class XLSheet
    {
        internal readonly Dictionary<long, XLCell> Cells = new Dictionary<long, XLCell>();
        internal XLSheet(C1XLBook book, string name) { Book = book; Name = name; }

        public C1XLBook Book { get; private set; }
        public string Name { get; set; }
        public int DefaultRowHeight { get; set; } = -1;
        public int DefaultColumnWidth { get; set; } = -1;
        public XLRowCollection Rows { get; private set; } = new XLRowCollection();
        public XLColumnCollection Columns { get; private set; } = new XLColumnCollection();
        public XLCellRangeCollection MergedCells { get; private set; } = new XLCellRangeCollection();

        public XLCell this[int row, int col]
        {
            get
            {
                XLCell c;
                long key = ((long)row << 32) | (uint)col;
                if (!Cells.TryGetValue(key, out c)) Cells[key] = c = new XLCell(this);
                return c;
            }
        }
    }

    public class XLSheetCollection : IEnumerable<XLSheet>
    {
        private readonly C1XLBook _book;
        private readonly List<XLSheet> _items = new List<XLSheet>();
        internal XLSheetCollection(C1XLBook book) { _book = book; }
        public int Count { get { return _items.Count; } }
        public XLSheet this[int index] { get { return _items[index]; } }
        public XLSheet this[string name] { get { return _items.Find(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase)); } }
        public XLSheet Add(string name) { var s = new XLSheet(_book, name); _items.Add(s); return s; }
        public IEnumerator<XLSheet> GetEnumerator() { return _items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return _items.GetEnumerator(); }
    }

    public class C1XLBook
    {
        /// <summary>
        /// In this stub a new book has no sheets until one is added, and Save adds "Sheet1" only
        /// when the book is still empty. The library's C1XLBook starts with one sheet already in
        /// it.
        /// </summary>
        public C1XLBook() { Sheets = new XLSheetCollection(this); }

        public XLSheetCollection Sheets { get; private set; }
        public CompatibilityMode CompatibilityMode { get; set; } = CompatibilityMode.Excel97;
        public Font DefaultFont { get; set; }

        public static int PixelsToTwips(int pixels) { return pixels * 15; }

        /// <summary>Writes the book: .xlsx for that extension or the 2007 mode, else .xls.</summary>
        public void Save(string fileName)
        {
            string ext = Path.GetExtension(fileName).ToLowerInvariant();
            bool xlsx = ext == ".xlsx" || ext != ".xls" && CompatibilityMode == CompatibilityMode.Excel2007;
            IWorkbook wb = xlsx ? (IWorkbook)new XSSFWorkbook() : new HSSFWorkbook();
            if (DefaultFont != null) { IFont f = wb.GetFontAt(0); f.FontName = DefaultFont.Name; f.FontHeightInPoints = DefaultFont.SizeInPoints; }
            var styles = new Dictionary<string, ICellStyle>();
            if (Sheets.Count == 0) Sheets.Add("Sheet1");
            foreach (XLSheet s in Sheets) WriteSheet(wb, s, styles);
            using (var fs = new FileStream(fileName, FileMode.Create, FileAccess.Write)) wb.Write(fs);
        }

        private static ICellStyle StyleFor(IWorkbook wb, XLStyle x, Dictionary<string, ICellStyle> styles)
        {
            if (x == null || x.IsEmpty) return null;
            // Equal styles share one workbook style: .xls files allow only about 4000.
            string key = x.Format + "|" + x.BackColor.ToArgb();
            ICellStyle st;
            if (styles.TryGetValue(key, out st)) return st;
            st = wb.CreateCellStyle();
            if (!string.IsNullOrEmpty(x.Format)) st.DataFormat = wb.CreateDataFormat().GetFormat(x.Format);
            if (!x.BackColor.IsEmpty && x.BackColor.A > 0)
            {
                st.FillPattern = FillPattern.SolidForeground;
                if (st is XSSFCellStyle) ((XSSFCellStyle)st).SetFillForegroundColor(new XSSFColor(new byte[] { x.BackColor.R, x.BackColor.G, x.BackColor.B }));
                else
                {
                    var palette = ((HSSFWorkbook)wb).GetCustomPalette();
                    var c = palette.FindSimilarColor(x.BackColor.R, x.BackColor.G, x.BackColor.B);
                    if (c != null) st.FillForegroundColor = c.Indexed;
                }
            }
            styles[key] = st;
            return st;
        }

        /// <summary>Dates without a format of their own are shown as short dates.</summary>
        private static readonly XLStyle DateStyle = new XLStyle(null) { Format = "yyyy-mm-dd" };

        private static void WriteSheet(IWorkbook wb, XLSheet s, Dictionary<string, ICellStyle> styles)
        {
            ISheet sh = wb.CreateSheet(WorkbookUtil.CreateSafeSheetName(s.Name ?? "Sheet"));
            if (s.DefaultRowHeight > 0) sh.DefaultRowHeight = (short)Math.Min(s.DefaultRowHeight, 8000);
            if (s.DefaultColumnWidth > 0) sh.DefaultColumnWidth = Math.Max(1, s.DefaultColumnWidth / 15 / 7);
            for (int i = 0; i < s.Columns.Count; i++)
            {
                XLColumn c = s.Columns[i];
                if (c.Width >= 0) sh.SetColumnWidth(i, Math.Min(255 * 256, c.Width / 15 * 256 / 7));
                if (!c.Visible) sh.SetColumnHidden(i, true);
                ICellStyle cs = StyleFor(wb, c.Style, styles);
                if (cs != null) sh.SetDefaultColumnStyle(i, cs);
            }
            var rows = new SortedDictionary<int, IRow>();
            Func<int, IRow> row = r => { IRow x; if (!rows.TryGetValue(r, out x)) rows[r] = x = sh.GetRow(r) ?? sh.CreateRow(r); return x; };
            for (int i = 0; i < s.Rows.Count; i++)
            {
                XLRow r = s.Rows[i];
                if (r.Height < 0 && r.Visible) continue;
                IRow xr = row(i);
                if (r.Height >= 0) xr.Height = (short)Math.Min(r.Height, 8000);
                if (!r.Visible) xr.ZeroHeight = true;
            }
            foreach (var kv in s.Cells)
            {
                int r = (int)(kv.Key >> 32), c = (int)(uint)kv.Key;
                ICell cell = row(r).CreateCell(c);
                object v = kv.Value.Value;
                if (v == null || v is DBNull) { }
                else if (v is DateTime) cell.SetCellValue((DateTime)v);
                else if (v is bool) cell.SetCellValue((bool)v);
                else if (v is string || v is char) cell.SetCellValue(v.ToString());
                else if (v is IConvertible) { try { cell.SetCellValue(Convert.ToDouble(v)); } catch { cell.SetCellValue(v.ToString()); } }
                else cell.SetCellValue(v.ToString());
                ICellStyle st = StyleFor(wb, kv.Value.OwnStyle, styles);
                if (st == null && v is DateTime) st = StyleFor(wb, DateStyle, styles);
                if (st != null) cell.CellStyle = st;
            }
            foreach (XLCellRange m in s.MergedCells)
                if (m.RowTo > m.RowFrom || m.ColumnTo > m.ColumnFrom)
                    try { sh.AddMergedRegion(new CellRangeAddress(m.RowFrom, m.RowTo, m.ColumnFrom, m.ColumnTo)); } catch (Exception) { }
        }
    }
}
