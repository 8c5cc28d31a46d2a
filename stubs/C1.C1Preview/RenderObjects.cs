// Stand-in for the print document library's render objects: written from the calls the program
// makes, not the maker's library. Each object measures itself for a width and draws itself with
// System.Drawing; the document (C1PrintDocument.cs) places them on pages. Lengths are in points.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Reflection;

namespace C1.C1Preview
{
    internal sealed class LayoutContext
    {
        internal static readonly Graphics Measurer = CreateMeasurer();
        internal UnitTypeEnum Unit = UnitTypeEnum.Inch;
        internal double BodyHeight = 700;
        internal Font DocFont = Style.DefaultFont;
        private static readonly Dictionary<Font, Font> WorldFonts = new Dictionary<Font, Font>();
        private static Graphics CreateMeasurer() { var g = Graphics.FromImage(new Bitmap(1, 1)); g.PageUnit = GraphicsUnit.Pixel; return g; }

        /// <summary>
        /// The font sized in world units, one unit a point: pages are drawn in pixels under a
        /// scale transform, as libgdiplus places text wrongly with a page unit of points.
        /// </summary>
        internal static Font World(Font f)
        {
            Font w;
            lock (WorldFonts) if (!WorldFonts.TryGetValue(f, out w)) WorldFonts[f] = w = new Font(f.FontFamily, f.SizeInPoints, f.Style, GraphicsUnit.Pixel);
            return w;
        }
    }

    public class RenderObjectCollection : Collection<RenderObject> { }

    public abstract class RenderObject
    {
        public Style Style { get; private set; } = new Style();
        public Unit Width { get; set; }
        public Unit Height { get; set; }
        public RenderObjectCollection Children { get; private set; } = new RenderObjectCollection();
        public C1PrintDocument Document { get; internal set; }

        public RenderObject Clone()
        {
            var o = (RenderObject)MemberwiseClone();
            o.Style = Style.Copy();
            o.Children = new RenderObjectCollection();
            foreach (var c in Children) o.Children.Add(c.Clone());
            return o;
        }

        internal double ResolveWidth(LayoutContext c, double parent)
        {
            if (Width.IsNone || Width.IsAuto) return parent;
            return Math.Max(1, Math.Min(parent, Width.ToPoints(c.Unit, parent, parent)));
        }

        internal double Indent(LayoutContext c, double width)
        {
            return Math.Max(0, Math.Min(width / 2, Style.Spacing.Left.ToPoints(c.Unit, width, 0)));
        }

        /// <summary>Height in points when laid out in the given width; by default the children stacked.</summary>
        internal virtual double Measure(LayoutContext c, double width)
        {
            double h = 0;
            foreach (var o in Children) h += o.Measure(c, o.ResolveWidth(c, width));
            if (!Height.IsNone && !Height.IsAuto) h = Math.Max(h, Height.ToPoints(c.Unit, c.BodyHeight, h));
            return h;
        }

        internal virtual void Draw(Graphics g, LayoutContext c, RectangleF r)
        {
            float y = r.Top;
            foreach (var o in Children)
            {
                float w = (float)o.ResolveWidth(c, r.Width), h = (float)o.Measure(c, w);
                o.Draw(g, c, new RectangleF(r.Left, y, w, h));
                y += h;
            }
        }
    }

    public class RenderArea : RenderObject { }

    public class RenderText : RenderObject
    {
        internal string Text = "";
        internal Color Color = Color.Black;
        internal AlignHorzEnum Align;
        internal Unit? DirectX, DirectY;

        public RenderText() { }
        public RenderText(string text, Font font, Color color, AlignHorzEnum align)
        {
            Text = text ?? ""; Style.Font = font; Color = color; Align = align;
        }

        internal Font FontFor(LayoutContext c) { return LayoutContext.World(Style.OwnFont ?? c.DocFont); }

        internal override double Measure(LayoutContext c, double width)
        {
            double w = Math.Max(1, width - Indent(c, width));
            return LayoutContext.Measurer.MeasureString(Text.Length == 0 ? " " : Text, FontFor(c), new SizeF((float)w, 100000)).Height;
        }

        internal override void Draw(Graphics g, LayoutContext c, RectangleF r)
        {
            float indent = (float)Indent(c, r.Width);
            using (var sf = new StringFormat(StringFormatFlags.NoClip))
            using (var b = new SolidBrush(Color))
            {
                // Justify falls through to near alignment here, so justified text is drawn
                // left-aligned, unlike the library, which spreads it across the line.
                sf.Alignment = Align == AlignHorzEnum.Center ? StringAlignment.Center : Align == AlignHorzEnum.Right ? StringAlignment.Far : StringAlignment.Near;
                g.DrawString(Text, FontFor(c), b, new RectangleF(r.Left + indent, r.Top, r.Width - indent, r.Height), sf);
            }
        }
    }

    public class RenderImage : RenderObject
    {
        internal Image Image;
        internal ImageAlign Align;

        public RenderImage(Image image, ImageAlign align) { Image = image; Align = align ?? new ImageAlign(); }

        private SizeF Natural()
        {
            if (Image == null) return SizeF.Empty;
            float dx = Image.HorizontalResolution > 0 ? Image.HorizontalResolution : 96, dy = Image.VerticalResolution > 0 ? Image.VerticalResolution : 96;
            return new SizeF(Image.Width * 72f / dx, Image.Height * 72f / dy);
        }

        private SizeF Fit(SizeF box)
        {
            SizeF n = Natural();
            if (n.Width <= 0 || n.Height <= 0) return SizeF.Empty;
            if (!Align.BestFit && n.Width <= box.Width && n.Height <= box.Height) return n;
            if (!Align.KeepAspectRatio && Align.BestFit) return box;
            float s = Math.Min(box.Width / n.Width, box.Height / n.Height);
            return new SizeF(n.Width * s, n.Height * s);
        }

        internal override double Measure(LayoutContext c, double width)
        {
            if (!Height.IsNone && !Height.IsAuto) return Math.Min(c.BodyHeight, Height.ToPoints(c.Unit, c.BodyHeight, Natural().Height));
            return Fit(new SizeF((float)width, (float)c.BodyHeight)).Height;
        }

        internal override void Draw(Graphics g, LayoutContext c, RectangleF r)
        {
            if (Image == null) return;
            SizeF s = Fit(r.Size);
            float x = Align.AlignHorz == ImageAlignHorzEnum.Center ? r.Left + (r.Width - s.Width) / 2 : Align.AlignHorz == ImageAlignHorzEnum.Right ? r.Right - s.Width : r.Left;
            float y = Align.AlignVert == ImageAlignVertEnum.Center ? r.Top + (r.Height - s.Height) / 2 : Align.AlignVert == ImageAlignVertEnum.Bottom ? r.Bottom - s.Height : r.Top;
            g.DrawImage(Image, x, y, s.Width, s.Height);
        }
    }

    public class RenderLine : RenderObject
    {
        public class Coordinates
        {
            public Unit X1 { get; set; }
            public Unit Y1 { get; set; }
            public Unit X2 { get; set; }
            public Unit Y2 { get; set; }
        }

        public Coordinates Line { get; private set; } = new Coordinates();

        internal override double Measure(LayoutContext c, double width)
        {
            return Height.IsNone || Height.IsAuto ? 1 : Height.ToPoints(c.Unit, c.BodyHeight, 0);
        }

        internal override void Draw(Graphics g, LayoutContext c, RectangleF r)
        {
            LineDef d = Style.ShapeLine ?? new LineDef("0.1mm", Color.Black);
            using (var pen = new Pen(d.Color, (float)Math.Max(0.1, d.Width.ToPoints(c.Unit, 0, 0))))
                g.DrawLine(pen, r.Left + (float)Line.X1.ToPoints(c.Unit, r.Width, r.Width), r.Top + (float)Line.Y1.ToPoints(c.Unit, r.Height, r.Height),
                    r.Left + (float)Line.X2.ToPoints(c.Unit, r.Width, r.Width), r.Top + (float)Line.Y2.ToPoints(c.Unit, r.Height, r.Height));
        }
    }

    public class TableCell
    {
        public string Text { get; set; } = "";
        public Style Style { get; private set; } = new Style();
        internal int SpanRows = 1, SpanCols = 1;
        internal bool Covered;
    }

    public class TableCol
    {
        public Unit Width { get; set; }
        public Unit Size { get { return Width; } set { Width = value; } }
    }

    public class TableRow { }

    public class TableVectors<T> where T : new()
    {
        internal readonly List<T> Items = new List<T>();
        public T this[int index] { get { while (Items.Count <= index) Items.Add(new T()); return Items[index]; } }
        public void Insert(int index, int count) { for (int i = 0; i < count; i++) Items.Insert(Math.Min(index, Items.Count), new T()); }
        public int VectorCount { get { return Items.Count; } }
    }

    public class TableCols : TableVectors<TableCol> { }
    public class TableRows : TableVectors<TableRow> { }

    public class TableCells
    {
        private readonly RenderTable _table;
        private readonly Dictionary<long, TableCell> _cells = new Dictionary<long, TableCell>();
        internal TableCells(RenderTable table) { _table = table; }
        public TableCell this[int row, int col]
        {
            get
            {
                TableCell c;
                if (!_cells.TryGetValue(((long)row << 32) | (uint)col, out c))
                {
                    _cells[((long)row << 32) | (uint)col] = c = new TableCell();
                    // Reading a row and a column extends the table to them.
                    object touched = _table.Rows[row];
                    touched = _table.Cols[col];
                }
                return c;
            }
        }
        internal TableCell Find(int row, int col) { TableCell c; _cells.TryGetValue(((long)row << 32) | (uint)col, out c); return c; }
    }

    public class RenderTable : RenderObject
    {
        public RenderTable() { Cells = new TableCells(this); }
        public RenderTable(C1PrintDocument document) : this() { Document = document; }

        public TableCells Cells { get; private set; }
        public TableCols Cols { get; private set; } = new TableCols();
        public TableRows Rows { get; private set; } = new TableRows();
        public Style CellStyle { get; private set; } = new Style();
        internal bool GridLines;

        internal Font CellFont(LayoutContext c, TableCell cell)
        {
            return LayoutContext.World((cell != null ? cell.Style.OwnFont : null) ?? CellStyle.OwnFont ?? Style.OwnFont ?? c.DocFont);
        }

        /// <summary>Column widths in points; fitted to the width unless the table may split across pages.</summary>
        internal double[] ColumnWidths(LayoutContext c, double width, bool split)
        {
            int n = Cols.VectorCount;
            var w = new double[n];
            double fixedSum = 0; int autos = 0;
            for (int i = 0; i < n; i++)
            {
                Unit u = Cols[i].Width;
                if (u.IsNone || u.IsAuto) { w[i] = -1; autos++; } else { w[i] = Math.Max(0, u.ToPoints(c.Unit, width, 0)); fixedSum += w[i]; }
            }
            double rest = Math.Max(width - fixedSum, 0);
            for (int i = 0; i < n; i++) if (w[i] < 0) w[i] = autos > 0 && rest > 0 ? rest / autos : width / Math.Max(n, 1);
            double sum = 0; foreach (var x in w) sum += x;
            if (!split && sum > width && sum > 0)
            {
                // A column wider than the whole page cannot be scaled in proportion: share evenly.
                bool even = Array.Exists(w, x => x >= width);
                for (int i = 0; i < n; i++) w[i] = even ? width / n : w[i] * width / sum;
            }
            return w;
        }

        internal double RowHeight(LayoutContext c, int row, double[] widths)
        {
            double h = 0;
            for (int col = 0; col < widths.Length; col++)
            {
                TableCell cell = Cells.Find(row, col);
                string t = cell == null || string.IsNullOrEmpty(cell.Text) ? " " : cell.Text;
                if (widths[col] > 0) h = Math.Max(h, LayoutContext.Measurer.MeasureString(t, CellFont(c, cell), new SizeF((float)Math.Max(1, widths[col] - 4), 100000)).Height);
            }
            return h + 4;
        }

        /// <summary>
        /// Cell spans and the Covered flag set by RenderC1Printable.Merge are read neither here nor
        /// in Measure or Draw, so each cell is drawn in its own row and column. In the library, a
        /// spanned cell is drawn across the rows and columns it covers.
        /// </summary>
        internal void DrawCell(Graphics g, LayoutContext c, int row, int col, RectangleF r)
        {
            TableCell cell = Cells.Find(row, col);
            LineDef border = (cell != null ? cell.Style.Borders.All : null) ?? CellStyle.Borders.All ?? Style.Borders.All;
            if (border == null && GridLines) border = new LineDef(0.5, Color.Gray);
            if (border != null && border.Width.ToPoints(UnitTypeEnum.Point, 0, 0) > 0)
                using (var pen = new Pen(border.Color, (float)border.Width.ToPoints(UnitTypeEnum.Point, 0, 0))) g.DrawRectangle(pen, r.X, r.Y, r.Width, r.Height);
            if (cell != null && !string.IsNullOrEmpty(cell.Text))
                using (var sf = new StringFormat(StringFormatFlags.NoClip))
                    g.DrawString(cell.Text, CellFont(c, cell), Brushes.Black, new RectangleF(r.X + 2, r.Y + 2, r.Width - 4, r.Height - 2), sf);
        }

        internal override double Measure(LayoutContext c, double width)
        {
            double[] w = ColumnWidths(c, width, false); double h = 0;
            for (int r = 0; r < Rows.VectorCount; r++) h += RowHeight(c, r, w);
            return h;
        }

        internal override void Draw(Graphics g, LayoutContext c, RectangleF rect)
        {
            double[] w = ColumnWidths(c, rect.Width, false); float y = rect.Top;
            for (int r = 0; r < Rows.VectorCount; r++)
            {
                float h = (float)RowHeight(c, r, w), x = rect.Left;
                for (int col = 0; col < w.Length; col++) { DrawCell(g, c, r, col, new RectangleF(x, y, (float)w[col], h)); x += (float)w[col]; }
                y += h;
            }
        }
    }

    /// <summary>
    /// Prints another object: a grid (anything with Rows, Cols and cell text) becomes a table,
    /// a control becomes a picture of itself.
    /// </summary>
    public class RenderC1Printable : RenderObject
    {
        public RenderC1Printable() { }
        public RenderC1Printable(C1PrintDocument document) { Document = document; }

        public object Object { get; set; }
        public SplitBehaviorEnum SplitHorzBehavior { get; set; }
        public SplitBehaviorEnum SplitVertBehavior { get; set; }
        public bool RepeatBordersHorz { get; set; }
        public bool RepeatBordersVert { get; set; }

        /// <summary>
        /// The printed object's rows, columns and cell text are found here by property or field
        /// name with reflection, and a getter that throws gives null. The library reaches a
        /// printable object through the printable interface that the object implements.
        /// </summary>
        private static object Get(object o, string name, params object[] args)
        {
            if (o == null) return null;
            foreach (var p in o.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
                if (p.Name == name && Fits(p.GetIndexParameters(), args))
                    try { return p.GetValue(o, args.Length == 0 ? null : args); } catch { return null; }
            FieldInfo f = args.Length == 0 ? o.GetType().GetField(name) : null;
            return f == null ? null : f.GetValue(o);
        }

        private static bool Fits(ParameterInfo[] ps, object[] args)
        {
            if (ps.Length != args.Length) return false;
            for (int i = 0; i < ps.Length; i++) if (!ps[i].ParameterType.IsInstanceOfType(args[i])) return false;
            return true;
        }

        private static int Int(object v, int fallback) { try { return v == null ? fallback : Convert.ToInt32(v); } catch { return fallback; } }

        private static int Field(object o, string name)
        {
            FieldInfo f = o.GetType().GetField(name);
            return f != null ? Convert.ToInt32(f.GetValue(o)) : Int(Get(o, name), 0);
        }

        /// <summary>Spans the table's cells over the grid's merged ranges (GetMergedRange, if it has one).</summary>
        private void Merge(RenderTable t, List<int> rows, List<int> cols)
        {
            MethodInfo merged = Object.GetType().GetMethod("GetMergedRange", new[] { typeof(int), typeof(int) });
            if (merged == null) return;
            for (int i = 0; i < rows.Count; i++)
                for (int j = 0; j < cols.Count; j++)
                {
                    if (t.Cells[i, j].Covered) continue;
                    object rg = merged.Invoke(Object, new object[] { rows[i], cols[j] });
                    int r2 = Math.Max(Field(rg, "r1"), Field(rg, "r2")), c2 = Math.Max(Field(rg, "c1"), Field(rg, "c2"));
                    int i2 = i, j2 = j;
                    while (i2 + 1 < rows.Count && rows[i2 + 1] <= r2) i2++;
                    while (j2 + 1 < cols.Count && cols[j2 + 1] <= c2) j2++;
                    if (i2 == i && j2 == j) continue;
                    t.Cells[i, j].SpanRows = i2 - i + 1; t.Cells[i, j].SpanCols = j2 - j + 1;
                    for (int a = i; a <= i2; a++) for (int b = j; b <= j2; b++) if (a != i || b != j) t.Cells[a, b].Covered = true;
                }
        }

        /// <summary>Builds the printed content from the object as it is now.</summary>
        internal RenderObject Build()
        {
            Children.Clear();
            RenderObject content = null;
            object rows = Get(Object, "Rows"), cols = Get(Object, "Cols");
            if (rows != null && cols != null)
            {
                var t = new RenderTable(Document) { GridLines = true };
                if (Get(Object, "Font") is Font) t.Style.Font = (Font)Get(Object, "Font"); // the grid prints in its own font
                int nr = Int(Get(rows, "Count"), 0), nc = Int(Get(cols, "Count"), 0), ti = 0;
                var visibleCols = new List<int>();
                for (int c = 0; c < nc; c++)
                {
                    object col = Get(cols, "Item", c);
                    int w = Int(Get(col, "WidthDisplay"), Int(Get(col, "Width"), -1));
                    if (Get(col, "Visible") is bool && !(bool)Get(col, "Visible") || w == 0) continue;
                    t.Cols[visibleCols.Count].Width = new Unit(w > 0 ? w : 64, UnitTypeEnum.Pixel);
                    visibleCols.Add(c);
                }
                MethodInfo display = Object.GetType().GetMethod("GetDataDisplay", new[] { typeof(int), typeof(int) });
                var visibleRows = new List<int>();
                for (int r = 0; r < nr; r++)
                {
                    if (Get(Get(rows, "Item", r), "Visible") is bool && !(bool)Get(Get(rows, "Item", r), "Visible")) continue;
                    for (int i = 0; i < visibleCols.Count; i++)
                    {
                        object v = display != null ? display.Invoke(Object, new object[] { r, visibleCols[i] }) : Get(Object, "Item", r, visibleCols[i]);
                        t.Cells[ti, i].Text = v == null ? "" : v.ToString();
                    }
                    visibleRows.Add(r);
                    ti++;
                }
                Merge(t, visibleRows, visibleCols);
                content = t;
            }
            else if (Object is System.Windows.Forms.Control)
            {
                var ctl = (System.Windows.Forms.Control)Object;
                var bmp = new Bitmap(Math.Max(1, ctl.Width), Math.Max(1, ctl.Height));
                ctl.DrawToBitmap(bmp, new Rectangle(0, 0, bmp.Width, bmp.Height));
                content = new RenderImage(bmp, new ImageAlign { BestFit = true, KeepAspectRatio = true, AlignHorz = ImageAlignHorzEnum.Center }) { Height = Height };
            }
            else if (Object is Image) content = new RenderImage((Image)Object, new ImageAlign());
            if (content != null) Children.Add(content);
            return content;
        }
    }

    /// <summary>
    /// Fragments here hold only a list of child fragments and no layout, unlike the library's
    /// fragments, which record the object they came from and where it was placed on a page.
    /// </summary>
    public class RenderFragment
    {
        public List<RenderFragment> Children { get; private set; } = new List<RenderFragment>();
    }

    public class RenderTableFragment : RenderFragment { }
    public class RenderC1PrintableFragment : RenderFragment { }
}
