// Stand-in for the 3D chart control the program uses (not served here): it holds a grid of
// values (Chart3DDataSetGrid) with axes and labels and draws it as bars in a plain oblique
// projection with GDI+; a 3D renderer is not rebuilt.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1Chart3D
{
    /// <summary>
    /// Draws the grid in Group0's ChartData.Set as bars whenever the control paints, reading axis,
    /// colour, header and label settings from the objects the control owns. Draw first fits the Z
    /// axis to the data range. It then paints from the back row forward and keeps each bar's
    /// outline in Bars, which CoordToDataIndex hit-tests, reaching the control through the owner
    /// that the Chart3DGroups constructor stores. If outlines overlap, the bar drawn last wins.
    /// Painting is held back while BeginUpdate calls outnumber EndUpdate calls or while Repaint is
    /// false. A 400 ms timer compares a summary string of the data and settings and redraws when it
    /// changes.
    /// </summary>
    public enum AnnotationMethodEnum { Values, ValueLabels }
    public enum AnnoPositionEnum { Edge = 2 }
    public enum BarFormatEnum { Single, SingleColor, Cluster, Group, WholeSeries }
    public enum ColorSetEnum { RainBow = 2 }
    public enum FormatEnum { NoFormat, userfmt }
    public enum PreviewMethodEnum { None, Rotate }

    public class Chart3DStyle
    {
        public Color BackColor { get; set; } = Color.Transparent;
        public Color BackColor2 { get; set; } = Color.Transparent;
        public Color ForeColor { get; set; } = Color.Black;
        public Color Color { get; set; } = Color.LightGray;
        public float Thickness { get; set; } = 1;
    }

    public class Chart3DTitle
    {
        public string Text { get; set; } = "";
    }

    public class Chart3DAxisLabel
    {
        public string Text { get; set; } = "";
        public double Value { get; set; }
    }

    public class Chart3DAxisLabelsCollection : IEnumerable<Chart3DAxisLabel>
    {
        readonly List<Chart3DAxisLabel> list = new List<Chart3DAxisLabel>();
        public int Count { get { return list.Count; } }
        public Chart3DAxisLabel this[int index] { get { return list[index]; } }
        public void Add(Chart3DAxisLabel label) { list.Add(label); }
        public void Clear() { list.Clear(); }
        public IEnumerator<Chart3DAxisLabel> GetEnumerator() { return list.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return list.GetEnumerator(); }
    }

    public class Chart3DGridLines
    {
        public Chart3DStyle Style { get; } = new Chart3DStyle();
        public bool IsOnXZPlane { get; set; }
        public bool IsOnYZPlane { get; set; }
    }

    public class Chart3DAxis
    {
        double min, max = 1, unitMajor = 1, unitMinor;
        public bool Visible { get; set; } = true;
        public string Title { get; set; } = "";
        public AnnotationMethodEnum AnnoMethod { get; set; }
        public AnnoPositionEnum AnnoPosition { get; set; }
        public FormatEnum AnnoFormat { get; set; }
        public string AnnoFormatString { get; set; } = "";
        public bool AnnoRotated { get; set; }
        public bool AutoMin { get; set; } = true;
        public bool AutoMax { get; set; } = true;
        public bool AutoMajor { get; set; } = true;
        public bool AutoMinor { get; set; } = true;
        public double Min { get { return min; } set { min = value; AutoMin = false; } }
        public double Max { get { return max; } set { max = value; AutoMax = false; } }
        public double UnitMajor { get { return unitMajor; } set { unitMajor = value; AutoMajor = false; } }
        public double UnitMinor { get { return unitMinor; } set { unitMinor = value; } }
        public Chart3DGridLines MajorGrid { get; } = new Chart3DGridLines();
        public Chart3DAxisLabelsCollection ValueLabels { get; } = new Chart3DAxisLabelsCollection();
        public bool ShouldSerializeMin() { return !AutoMin; }
        public bool ShouldSerializeMax() { return !AutoMax; }
        public bool ShouldSerializeUnitMajor() { return !AutoMajor; }
        public bool ShouldSerializeUnitMinor() { return unitMinor != 0; }

        /// <summary>Takes the automatic limits and step from the data range where they are automatic.</summary>
        internal void Fit(double lo, double hi)
        {
            if (hi - lo < 1e-12) { hi += 1; lo -= lo == 0 ? 0 : 1; }
            double raw = (hi - lo) / 5, mag = Math.Pow(10, Math.Floor(Math.Log10(raw))), n = raw / mag;
            double step = (n < 1.5 ? 1 : n < 3 ? 2 : n < 7 ? 5 : 10) * mag;
            if (AutoMajor) unitMajor = step;
            if (AutoMin) min = Math.Floor(lo / step) * step;
            if (AutoMax) max = Math.Ceiling(hi / step) * step;
        }
    }

    public class Chart3DView
    {
        public bool IsInteractive { get; set; }
        public PreviewMethodEnum PreviewMethod { get; set; }
        public double ViewportScale { get; set; } = 1;
        public double ViewportHorizontalShift { get; set; }
        public double ViewportVerticalShift { get; set; }
    }

    public class Chart3DArea
    {
        public Chart3DAxis AxisX { get; } = new Chart3DAxis();
        public Chart3DAxis AxisY { get; } = new Chart3DAxis();
        public Chart3DAxis AxisZ { get; } = new Chart3DAxis();
        public Chart3DView View { get; } = new Chart3DView();
        public Chart3DStyle Style { get; } = new Chart3DStyle();
    }

    /// <summary>A grid of values: Item(column, row); column i stands at ColumnOrigin + i * ColumnDelta on the X axis, row j likewise on Y.</summary>
    public class Chart3DDataSetGrid
    {
        double[,] data = new double[0, 0];
        public int ColumnCount { get { return data.GetLength(0); } set { Resize(value, RowCount); } }
        public int RowCount { get { return data.GetLength(1); } set { Resize(ColumnCount, value); } }
        public double ColumnOrigin { get; set; }
        public double ColumnDelta { get; set; } = 1;
        public double RowOrigin { get; set; }
        public double RowDelta { get; set; } = 1;
        public double[,] GridData { get { return (double[,])data.Clone(); } set { data = (double[,])value.Clone(); } }
        public object this[int column, int row]
        {
            get { return data[column, row]; }
            set { data[column, row] = value == null || value is DBNull ? double.NaN : Convert.ToDouble(value); }
        }
        void Resize(int columns, int rows)
        {
            var next = new double[Math.Max(0, columns), Math.Max(0, rows)];
            for (int c = 0; c < Math.Min(columns, ColumnCount); c++)
                for (int r = 0; r < Math.Min(rows, RowCount); r++) next[c, r] = data[c, r];
            data = next;
        }
    }

    public class Chart3DData
    {
        internal C1Chart3D Owner;
        public Chart3DDataSetGrid Set { get; set; } = new Chart3DDataSetGrid();
        /// <summary>The grid cell whose bar was drawn under (x, y), or -1, -1.</summary>
        public void CoordToDataIndex(int x, int y, ref int column, ref int row)
        {
            column = -1; row = -1;
            foreach (var bar in Owner.Bars) if (bar.Item3.IsVisible(x, y)) { column = bar.Item1; row = bar.Item2; }
        }
    }

    public class Chart3DBar
    {
        public Dictionary<Point, Color> Colors { get; } = new Dictionary<Point, Color>();
        public BarFormatEnum RowFormat { get; set; }
        public BarFormatEnum ColumnFormat { get; set; }
        public void SetBarColor(int column, int row, Color color) { Colors[new Point(column, row)] = color; }
    }

    public class Chart3DElevation
    {
        public Color MeshTopColor { get; set; } = Color.Gainsboro;
        public bool IsShaded { get; set; }
        public bool IsMeshed { get; set; }
        public int Transparency { get; set; }
    }

    public class Chart3DContour { public bool IsZoned { get; set; } }

    public class Chart3DGroup
    {
        public Chart3DBar Bar { get; } = new Chart3DBar();
        public Chart3DData ChartData { get; } = new Chart3DData();
        public Chart3DElevation Elevation { get; } = new Chart3DElevation();
        public Chart3DContour Contour { get; } = new Chart3DContour();
    }

    /// <summary>The colours of the value levels; setting ColorSet fills them with the rainbow set.</summary>
    public class Chart3DContourStyles
    {
        ColorSetEnum colorSet;
        public List<Color> Colors { get; } = new List<Color>();
        public ColorSetEnum ColorSet
        {
            get { return colorSet; }
            set
            {
                colorSet = value; Colors.Clear();
                for (int i = 0; i < 10; i++)
                    Colors.Add(FromHue(240 - i * 24));
            }
        }
        static Color FromHue(double hue)
        {
            double x = 1 - Math.Abs(hue / 60 % 2 - 1);
            double[] rgb = hue < 60 ? new[] { 1, x, 0 } : hue < 120 ? new[] { x, 1, 0 } : hue < 180 ? new[] { 0, 1, x } : new[] { 0, x, 1 };
            return Color.FromArgb((int)(rgb[0] * 255), (int)(rgb[1] * 255), (int)(rgb[2] * 255));
        }
    }

    public class Chart3DGroups
    {
        public Chart3DGroups(C1Chart3D owner) { Group0.ChartData.Owner = owner; ContourStyles.ColorSet = ColorSetEnum.RainBow; }
        public Chart3DGroup Group0 { get; } = new Chart3DGroup();
        public Chart3DContourStyles ContourStyles { get; } = new Chart3DContourStyles();
    }

    public class Chart3DLabelsCollection : List<Chart3DTitle> { }

    public class Chart3DLabels
    {
        public Chart3DLabelsCollection LabelsCollection { get; } = new Chart3DLabelsCollection();
    }

    [ToolboxItem(true)]
    public class C1Chart3D : Control, ISupportInitialize
    {
        int updating;
        internal readonly List<Tuple<int, int, GraphicsPath>> Bars = new List<Tuple<int, int, GraphicsPath>>();

        public C1Chart3D()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.SupportsTransparentBackColor, true);
            BackColor = Color.White;
            ChartGroups = new Chart3DGroups(this);
        }

        public Chart3DArea ChartArea { get; } = new Chart3DArea();
        public Chart3DGroups ChartGroups { get; }
        public Chart3DTitle Header { get; } = new Chart3DTitle();
        public Chart3DLabels ChartLabels { get; } = new Chart3DLabels();
        public bool UseDoubleBuffer { get { return DoubleBuffered; } set { DoubleBuffered = value; } }
        /// <summary>The designer's saved settings; the stand-in starts from its defaults.</summary>
        [Browsable(false)] public string PropBag { get; set; }

        public event EventHandler ChartChanged;

        bool repaint = true;
        /// <summary>False holds drawing back while the chart is being filled; True draws it again.</summary>
        public bool Repaint
        {
            get { return repaint; }
            set { repaint = value; if (value) { Invalidate(); ChartChanged?.Invoke(this, EventArgs.Empty); } }
        }

        public void BeginUpdate() { updating++; }
        public void EndUpdate() { if (updating > 0) updating--; if (updating == 0) { Invalidate(); ChartChanged?.Invoke(this, EventArgs.Empty); } }
        void ISupportInitialize.BeginInit() { BeginUpdate(); }
        void ISupportInitialize.EndInit() { EndUpdate(); }

        // The settings objects do not report their changes, so a shown chart compares a summary
        // of its data a few times a second and draws again when it differs.
        readonly Timer watch = new Timer { Interval = 400 };
        string shownState;

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            watch.Tick -= Watch; watch.Tick += Watch; watch.Start();
        }

        protected override void OnHandleDestroyed(EventArgs e) { watch.Stop(); base.OnHandleDestroyed(e); }

        protected override void Dispose(bool disposing) { if (disposing) watch.Dispose(); base.Dispose(disposing); }

        void Watch(object sender, EventArgs e)
        {
            if (!Visible || updating > 0 || !repaint) return;
            var set = ChartGroups.Group0.ChartData.Set;
            var a = ChartArea;
            string now = string.Join("|", Header.Text, set.ColumnCount, set.RowCount, set.GridData.Cast<double>().Sum(), ChartGroups.Group0.Bar.Colors.Count,
                a.AxisX.ValueLabels.Count, a.AxisY.ValueLabels.Count, a.AxisZ.Min, a.AxisZ.Max, a.AxisZ.AnnoFormatString, a.Style.BackColor, a.Style.ForeColor);
            if (now != shownState) { shownState = now; Invalidate(); }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (updating == 0 && repaint) Draw(e.Graphics, ClientRectangle);
        }

        /// <summary>Bars on the floor grid: X across by column, Y in depth by row, Z up by value.</summary>
        void Draw(Graphics g, Rectangle bounds)
        {
            foreach (var b in Bars) b.Item3.Dispose();
            Bars.Clear();
            g.SmoothingMode = SmoothingMode.AntiAlias;
            var area = ChartArea;
            if (area.Style.BackColor.A > 0) using (var b = new SolidBrush(area.Style.BackColor)) g.FillRectangle(b, bounds);
            var set = ChartGroups.Group0.ChartData.Set;
            int cols = set.ColumnCount, rows = set.RowCount;
            var font = Font;
            using (var fore = new SolidBrush(area.Style.ForeColor))
            {
                Rectangle r = Rectangle.Inflate(bounds, -10, -10);
                if (Header.Text != "") { g.DrawString(Header.Text, font, fore, r.Left, r.Top); r.Y += font.Height + 4; r.Height -= font.Height + 4; }
                if (cols == 0 || rows == 0 || r.Width < 40 || r.Height < 40) return;
                double lo = double.MaxValue, hi = double.MinValue;
                foreach (double v in set.GridData) if (!double.IsNaN(v)) { lo = Math.Min(lo, v); hi = Math.Max(hi, v); }
                if (lo > hi) { lo = 0; hi = 1; }
                area.AxisZ.Fit(Math.Min(0, lo), Math.Max(0, hi));
                double zMin = area.AxisZ.Min, zMax = area.AxisZ.Max <= zMin ? zMin + 1 : area.AxisZ.Max;
                // Oblique projection: each row steps back up and to the right by (dx, dy).
                float labelW = 60, scale = (float)Math.Max(0.2, Math.Min(2, area.View.ViewportScale));
                float depthX = r.Width * 0.35f, depthY = r.Height * 0.3f;
                float floorW = (r.Width - labelW - depthX) * Math.Min(1, scale), height = (r.Height - depthY - font.Height * 2) * Math.Min(1, scale);
                float cw = floorW / cols, dx = depthX / rows, dy = depthY / rows;
                var origin = new PointF(r.Left + labelW + (float)(area.View.ViewportHorizontalShift * r.Width * 0.1), r.Bottom - font.Height * 2 + (float)(area.View.ViewportVerticalShift * r.Height * 0.1));
                Func<double, double, double, PointF> at = (c, row, z) => new PointF(origin.X + (float)(c * cw + row * dx), origin.Y - (float)(row * dy + (z - zMin) / (zMax - zMin) * height));
                using (var grid = new Pen(area.AxisZ.MajorGrid.Style.Color, Math.Max(1, area.AxisZ.MajorGrid.Style.Thickness)))
                {
                    double unit = area.AxisZ.UnitMajor;
                    for (int k = 0; unit > 0 && k <= 100 && zMin + k * unit <= zMax + unit * 1e-9; k++)
                    {
                        double z = zMin + k * unit;
                        g.DrawLines(grid, new[] { at(0, 0, z), at(0, rows, z), at(cols, rows, z) });
                        string text;
                        try { text = z.ToString(area.AxisZ.AnnoFormatString == "" ? "G" : area.AxisZ.AnnoFormatString); } catch (FormatException) { text = z.ToString("G"); }
                        if (area.AxisZ.Visible) { SizeF sz = g.MeasureString(text, font); PointF p = at(0, 0, z); g.DrawString(text, font, fore, p.X - sz.Width - 4, p.Y - sz.Height / 2); }
                    }
                    g.DrawPolygon(grid, new[] { at(0, 0, zMin), at(cols, 0, zMin), at(cols, rows, zMin), at(0, rows, zMin) });
                }
                // Back rows first, so nearer bars cover farther ones.
                var palette = ChartGroups.ContourStyles.Colors;
                for (int row = rows - 1; row >= 0; row--)
                    for (int c = 0; c < cols; c++)
                    {
                        double v = set.GridData[c, row];
                        if (double.IsNaN(v)) continue;
                        Color color;
                        if (!ChartGroups.Group0.Bar.Colors.TryGetValue(new Point(c, row), out color))
                            color = palette.Count == 0 ? Color.SteelBlue : palette[(int)Math.Min(palette.Count - 1, Math.Max(0, (v - zMin) / (zMax - zMin) * palette.Count))];
                        double c0 = c + 0.15, c1 = c + 0.85, r0 = row + 0.15, r1 = row + 0.85, z0 = Math.Max(zMin, Math.Min(0, zMax)), z1 = Math.Max(zMin, Math.Min(zMax, v));
                        var front = new[] { at(c0, r0, z0), at(c1, r0, z0), at(c1, r0, z1), at(c0, r0, z1) };
                        var side = new[] { at(c1, r0, z0), at(c1, r1, z0), at(c1, r1, z1), at(c1, r0, z1) };
                        var top = new[] { at(c0, r0, z1), at(c1, r0, z1), at(c1, r1, z1), at(c0, r1, z1) };
                        using (var b = new SolidBrush(color)) g.FillPolygon(b, front);
                        using (var b = new SolidBrush(ControlPaint.Dark(color, 0.1f))) g.FillPolygon(b, side);
                        using (var b = new SolidBrush(ControlPaint.Light(color))) g.FillPolygon(b, top);
                        g.DrawPolygon(Pens.DimGray, front); g.DrawPolygon(Pens.DimGray, side); g.DrawPolygon(Pens.DimGray, top);
                        var path = new GraphicsPath();
                        path.AddPolygon(front); path.AddPolygon(side); path.AddPolygon(top);
                        Bars.Add(Tuple.Create(c, row, path));
                    }
                // Column labels along the front edge, row labels along the right side.
                foreach (var l in area.AxisX.ValueLabels.Where(l => area.AxisX.Visible && area.AxisX.AnnoMethod == AnnotationMethodEnum.ValueLabels))
                {
                    PointF p = at((l.Value - set.ColumnOrigin) / set.ColumnDelta + 0.5, 0, zMin);
                    var state = g.Save();
                    g.TranslateTransform(p.X, p.Y + 4);
                    if (area.AxisX.AnnoRotated) g.RotateTransform(30);
                    g.DrawString(l.Text, font, fore, 0, 0);
                    g.Restore(state);
                }
                foreach (var l in area.AxisY.ValueLabels.Where(l => area.AxisY.Visible && area.AxisY.AnnoMethod == AnnotationMethodEnum.ValueLabels))
                {
                    PointF p = at(cols, (l.Value - set.RowOrigin) / set.RowDelta + 0.5, zMin);
                    g.DrawString(l.Text, font, fore, p.X + 4, p.Y - font.Height / 2);
                }
                // Axis titles: value axis above its labels, X below the front edge, Y beyond the right side.
                PointF zt = at(0, 0, zMax), xt = at(cols / 2.0, 0, zMin), yt = at(cols, rows, zMin);
                g.DrawString(area.AxisZ.Title, font, fore, Math.Max(bounds.Left, zt.X - labelW), zt.Y - font.Height * 2);
                g.DrawString(area.AxisX.Title, font, fore, xt.X, xt.Y + font.Height * 1.2f);
                g.DrawString(area.AxisY.Title, font, fore, Math.Min(yt.X + 8, bounds.Right - g.MeasureString(area.AxisY.Title, font).Width), yt.Y - font.Height * 2);
            }
        }
    }
}
