// Stand-in for the 2D chart library's drawing (not served here; Mono's DataVisualization throws
// NotImplementedException, so plain GDI+): header, footer, legend, axes with value labels and
// grid, alarm zones, line/XY, step, bar, area, pie, radar, polar, bubble, hi-lo, candle and
// gantt series, trend lines and chart labels. Remembers where it drew each point for hit tests.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;

namespace C1.Win.C1Chart
{
    internal class Renderer
    {
        class Hit { public int Group, Series, Point; public PointF Anchor; public RectangleF Box; public GraphicsPath Shape; }

        readonly C1Chart chart;
        readonly List<Hit> hits = new List<Hit>();
        readonly List<Hit> legendHits = new List<Hit>();
        Rectangle bounds, plot, legendBox, headerBox, footerBox;
        Font font;
        // Current axis ranges of the Cartesian plot.
        double xMin, xMax;
        readonly double[] yMin = new double[2], yMax = new double[2];

        internal Renderer(C1Chart chart) { this.chart = chart; }

        static bool Shown(ChartDataSeries s) { return s.Display == SeriesDisplayEnum.Show; }
        static Color Fill(ChartDataSeries s) { return s.FillStyle.Color1.IsEmpty ? s.LineStyle.Color : s.FillStyle.Color1; }
        static Brush FillBrush(FillStyle f, Color color, RectangleF box)
        {
            if (f.Alpha < 255) color = Color.FromArgb(Math.Max(0, f.Alpha), color);
            return f.FillType == FillTypeEnum.Gradient && !f.Color2.IsEmpty && box.Width > 0 && box.Height > 0
                ? new LinearGradientBrush(box, color, f.Color2, 90f) : (Brush)new SolidBrush(color);
        }
        IEnumerable<ChartGroup> Groups { get { return chart.ChartGroups.Where(g => g.Visible && g.ChartData.SeriesList.Count > 0); } }

        /// <summary>The point under the mouse when the group highlights (group, series, point), or null.</summary>
        internal Tuple<int, int, int> Highlighted;

        internal void Render(Graphics g, Rectangle b)
        {
            hits.Clear(); legendHits.Clear();
            bounds = b; font = chart.Font;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            using (var back = new SolidBrush(chart.BackColor)) g.FillRectangle(back, b);
            FillBox(g, chart.Style, b);
            FillBox(g, chart.ChartArea.Style, b);
            // The chart area fills the bounds less its margins, so a cell-sized chart still draws.
            var m = chart.ChartArea.Margins;
            Rectangle r = Rectangle.FromLTRB(b.Left + m.Left, b.Top + m.Top, b.Right - m.Right, b.Bottom - m.Bottom);
            headerBox = DrawTitle(g, chart.Header, ref r);
            footerBox = DrawTitle(g, chart.Footer, ref r);
            legendBox = DrawLegend(g, ref r);
            plot = r;
            if (r.Width < 1 || r.Height < 1) return;
            var groups = Groups.ToList();
            if (groups.Count == 0) { DrawAxes(g, false); return; }
            if (groups[0].ChartType == Chart2DTypeEnum.Pie) DrawPies(g, groups[0]);
            else if (groups[0].ChartType == Chart2DTypeEnum.Radar || groups[0].ChartType == Chart2DTypeEnum.Polar) DrawRadar(g, groups[0]);
            else DrawCartesian(g, groups);
            DrawLabels(g);
            DrawHighlight(g);
        }

        void DrawHighlight(Graphics g)
        {
            var h = Highlighted;
            if (h == null || h.Item1 >= chart.ChartGroups.Count) return;
            bool series = chart.ChartGroups[h.Item1].ChartData.HighLight.PlotElement == PlotElementEnum.Series;
            using (var pen = new Pen(Color.FromArgb(200, Color.Gold), 3))
                foreach (var hit in hits.Where(x => x.Group == h.Item1 && x.Series == h.Item2 && (series || x.Point == h.Item3)))
                    if (hit.Shape != null) g.DrawPath(pen, hit.Shape); else g.DrawRectangle(pen, hit.Box.X - 1, hit.Box.Y - 1, hit.Box.Width + 2, hit.Box.Height + 2);
        }

        /// <summary>Moves the highlight to the point under p in a group whose HighLight is active; true when it changed.</summary>
        internal bool Track(Point p)
        {
            Tuple<int, int, int> now = null;
            foreach (var grp in chart.ChartGroups.Where(x => x.ChartData.HighLight.Activation != HighlightActivationEnum.None))
            {
                var hit = hits.LastOrDefault(x => x.Group == grp.Index && (x.Shape != null ? x.Shape.IsVisible(p) : x.Box.Contains(p)));
                if (hit != null) now = Tuple.Create(hit.Group, hit.Series, hit.Point);
            }
            if (Equals(now, Highlighted)) return false;
            Highlighted = now;
            return true;
        }

        // ---------- titles and legend ----------

        Font StyleFont(Style s) { return s.Font ?? font; }

        Rectangle DrawTitle(Graphics g, Title t, ref Rectangle r)
        {
            if (!t.Visible || string.IsNullOrEmpty(t.Text)) return Rectangle.Empty;
            Font f = StyleFont(t.Style);
            // A turned title reads as one line across its box's length: a side title along the chart's
            // height, a top or bottom one in a strip as high as its text is long.
            bool turned = IsVertical(t.Style.Rotation);
            Size one = Size.Ceiling(g.MeasureString(t.Text, f));
            Rectangle box;
            if (t.Compass == CompassEnum.West || t.Compass == CompassEnum.East)
            {
                int w = turned ? one.Height : Math.Min(one.Width, r.Width / 3);
                box = new Rectangle(t.Compass == CompassEnum.West ? r.Left : r.Right - w, r.Top, w, r.Height);
                if (t.Compass == CompassEnum.West) r.X += w + 4;
                r.Width -= w + 4;
            }
            else
            {
                int h = turned ? Math.Min(one.Width, r.Height / 3) : Size.Ceiling(g.MeasureString(t.Text, f, r.Width)).Height;
                box = new Rectangle(r.Left, t.Compass == CompassEnum.South ? r.Bottom - h : r.Top, r.Width, h);
                if (t.Compass != CompassEnum.South) r.Y += h + 4;
                r.Height -= h + 4;
            }
            DrawText(g, t.Text, f, t.Style, box, t.Style.HorizontalAlignment);
            return box;
        }

        /// <summary>Fills a box with a style's back colour, gradient or hatch, and draws its border.</summary>
        static void FillBox(Graphics g, Style s, RectangleF box)
        {
            if (box.Width < 1 || box.Height < 1) return;
            if (s.BackColor.A > 0)
                using (Brush b = s.HatchStyle != HatchStyleEnum.None ? new HatchBrush((HatchStyle)s.HatchStyle, s.ForeColor, s.BackColor)
                    : s.GradientStyle != GradientStyleEnum.None && s.BackColor2.A > 0 ? (Brush)new LinearGradientBrush(box, s.BackColor, s.BackColor2, 90f) : new SolidBrush(s.BackColor))
                    g.FillRectangle(b, box);
            if (s.Border.BorderStyle != BorderStyleEnum.None && s.Border.BorderStyle != BorderStyleEnum.NoBorder)
                using (var p = new Pen(s.Border.Color, Math.Max(1, s.Border.Thickness))) g.DrawRectangle(p, box.X, box.Y, box.Width - 1, box.Height - 1);
        }

        void DrawText(Graphics g, string text, Font f, Style s, RectangleF box, AlignHorzEnum align)
        {
            FillBox(g, s, box);
            using (var sf = new StringFormat { LineAlignment = StringAlignment.Center })
            using (var b = new SolidBrush(s.ForeColor))
            {
                sf.Alignment = align == AlignHorzEnum.Near || align == AlignHorzEnum.Left || align == AlignHorzEnum.TopLeft ? StringAlignment.Near
                    : align == AlignHorzEnum.Far || align == AlignHorzEnum.Right || align == AlignHorzEnum.BottomRight ? StringAlignment.Far : StringAlignment.Center;
                // Turned text is drawn through a rotation about the box's centre (GDI+ on Mono draws no vertical format).
                float angle = s.Rotation == RotationEnum.Rotate180 || s.Rotation == RotationEnum.Angle180 || s.Rotation == RotationEnum.Rotation180 ? 180
                    : !IsVertical(s.Rotation) ? 0 : s.Rotation == RotationEnum.Rotate270 || s.Rotation == RotationEnum.Rotation270 || s.Rotation == RotationEnum.Rotated270 ? 90 : -90;
                if (angle == 0) { g.DrawString(text, f, b, box, sf); return; }
                var state = g.Save();
                g.TranslateTransform(box.X + box.Width / 2, box.Y + box.Height / 2);
                g.RotateTransform(angle);
                float w = angle == 180 ? box.Width : box.Height, h = angle == 180 ? box.Height : box.Width;
                g.DrawString(text, f, b, new RectangleF(-w / 2, -h / 2, w, h), sf);
                g.Restore(state);
            }
        }

        static bool IsVertical(RotationEnum r)
        {
            return r == RotationEnum.Rotate90 || r == RotationEnum.Rotate270 || r == RotationEnum.Angle90 || r == RotationEnum.Rotation90 || r == RotationEnum.Rotation270 || r == RotationEnum.Rotated270;
        }

        Rectangle DrawLegend(Graphics g, ref Rectangle r)
        {
            var lg = chart.Legend;
            var entries = new List<Tuple<string, Color, int, int>>();
            foreach (var grp in Groups)
            {
                var list = grp.ChartData.SeriesList;
                for (int i = 0; i < list.Count; i++)
                    if (list[i].LegendEntry && list[i].Display != SeriesDisplayEnum.Exclude)
                        entries.Add(Tuple.Create(list[i].Label, Shown(list[i]) ? Fill(list[i]) : Color.LightGray, grp.Index, i));
                foreach (var t in grp.ChartData.TrendsList.Where(t => t.LegendEntry))
                    entries.Add(Tuple.Create(t.TrendLineType.ToString(), t.LineStyle.Color, -1, -1));
            }
            if (!lg.Visible || entries.Count == 0) return Rectangle.Empty;
            if (lg.Reversed || chart.ChartGroups[0].LegendReversed) entries.Reverse();
            Font f = StyleFont(lg.Style);
            int rowH = (int)Math.Ceiling(f.GetHeight(g)) + 2;
            bool horizontal = lg.Compass == CompassEnum.North || lg.Compass == CompassEnum.South;
            int[] widths = entries.Select(e => (int)g.MeasureString(e.Item1 ?? "", f).Width + rowH + 8).ToArray();
            // The legend draws no title row here, because titleH stays 0 and the entries start at
            // the top of the box; C1Chart itself shows a legend's Text as a title above its
            // entries.
            int titleH = 0;
            Size sz = horizontal ? new Size(Math.Min(widths.Sum(), r.Width), rowH + titleH + 4)
                                 : new Size(Math.Min(widths.Max(), r.Width / 2), Math.Min(rowH * entries.Count + titleH + 4, r.Height));
            Rectangle box;
            switch (lg.Compass)
            {
                case CompassEnum.West: box = new Rectangle(r.Left, r.Top + (r.Height - sz.Height) / 2, sz.Width, sz.Height); r.X += sz.Width + 6; r.Width -= sz.Width + 6; break;
                case CompassEnum.North: box = new Rectangle(r.Left + (r.Width - sz.Width) / 2, r.Top, sz.Width, sz.Height); r.Y += sz.Height + 4; r.Height -= sz.Height + 4; break;
                case CompassEnum.South: box = new Rectangle(r.Left + (r.Width - sz.Width) / 2, r.Bottom - sz.Height, sz.Width, sz.Height); r.Height -= sz.Height + 4; break;
                default: box = new Rectangle(r.Right - sz.Width, r.Top + (r.Height - sz.Height) / 2, sz.Width, sz.Height); r.Width -= sz.Width + 6; break;
            }
            DrawText(g, "", f, lg.Style, box, AlignHorzEnum.Near);
            using (var tb = new SolidBrush(lg.Style.ForeColor))
            {
                int x = box.Left + 2, y = box.Top + 2 + titleH;
                for (int i = 0; i < entries.Count; i++)
                {
                    var e = entries[i];
                    using (var sb = new SolidBrush(e.Item2)) g.FillRectangle(sb, x, y + 2, rowH - 6, rowH - 6);
                    g.DrawString(e.Item1 ?? "", f, tb, x + rowH, y);
                    if (e.Item3 >= 0) legendHits.Add(new Hit { Group = e.Item3, Series = e.Item4, Box = new RectangleF(x, y, widths[i], rowH) });
                    if (horizontal) x += widths[i]; else y += rowH;
                }
            }
            return box;
        }

        // ---------- Cartesian charts ----------

        static bool IsBar(Chart2DTypeEnum t) { return t == Chart2DTypeEnum.Bar || t == Chart2DTypeEnum.Histogram; }

        /// <summary>Y of series s at point i; in a stacked 100% group, its percentage of the point's total.</summary>
        static double Val(ChartGroup grp, int s, int i)
        {
            double v = i < grp.ChartData.SeriesList[s].Y.Length ? grp.ChartData.SeriesList[s].Y.Values[i] : double.NaN;
            if (!grp.Stacked || !grp.Is100Percent || double.IsNaN(v)) return v;
            double total = grp.ChartData.SeriesList.Where(o => Shown(o) && i < o.Y.Length && !double.IsNaN(o.Y.Values[i])).Sum(o => Math.Abs(o.Y.Values[i]));
            return total == 0 ? 0 : 100 * v / total;
        }

        /// <summary>Values summed over the series before series s at point i, when the group stacks.</summary>
        static double Below(ChartGroup grp, int s, int i, double v)
        {
            double sum = 0;
            if (!grp.Stacked) return 0;
            for (int k = 0; k < s; k++)
            {
                if (!Shown(grp.ChartData.SeriesList[k])) continue;
                double w = Val(grp, k, i);
                if (!double.IsNaN(w) && (w >= 0) == (v >= 0)) sum += w;
            }
            return sum;
        }

        static void Range(Axis a, double lo, double hi, out double min, out double max)
        {
            if (double.IsInfinity(lo) || double.IsInfinity(hi)) { lo = 0; hi = 1; }
            if (hi - lo < 1e-12) { hi += 0.5 + Math.Abs(hi) * 0.1; lo -= 0.5 + Math.Abs(lo) * 0.1; }
            double step = NiceStep(hi - lo);
            min = a.AutoMin ? Math.Floor(lo / step) * step : a.Min;
            max = a.AutoMax ? Math.Ceiling(hi / step) * step : a.Max;
            if (max <= min) max = min + 1;
        }

        static double NiceStep(double range)
        {
            double raw = range / 5, mag = Math.Pow(10, Math.Floor(Math.Log10(raw))), n = raw / mag;
            return (n < 1.5 ? 1 : n < 3 ? 2 : n < 7 ? 5 : 10) * mag;
        }

        int YAxisOf(ChartGroup grp) { return grp.Index == 1 && chart.ChartArea.AxisY2.Visible ? 1 : 0; }

        PointF Map(double x, double y, int yAxis)
        {
            var area = chart.ChartArea;
            double fx = (x - xMin) / (xMax - xMin), fy = (y - yMin[yAxis]) / (yMax[yAxis] - yMin[yAxis]);
            if (area.AxisX.Reversed) fx = 1 - fx;
            if ((yAxis == 0 ? area.AxisY : area.AxisY2).Reversed) fy = 1 - fy;
            return area.Inverted ? new PointF((float)(plot.Left + fy * plot.Width), (float)(plot.Bottom - fx * plot.Height))
                                 : new PointF((float)(plot.Left + fx * plot.Width), (float)(plot.Bottom - fy * plot.Height));
        }

        void DrawCartesian(Graphics g, List<ChartGroup> groups)
        {
            double xlo = double.PositiveInfinity, xhi = double.NegativeInfinity, spacing = double.PositiveInfinity;
            var ylo = new[] { double.PositiveInfinity, double.PositiveInfinity }; var yhi = new[] { double.NegativeInfinity, double.NegativeInfinity };
            bool bars = false;
            foreach (var grp in groups)
            {
                int ya = YAxisOf(grp);
                bars |= IsBar(grp.ChartType) || grp.ChartType == Chart2DTypeEnum.Gantt || grp.ChartType == Chart2DTypeEnum.Candle;
                if (IsBar(grp.ChartType) || grp.ChartType == Chart2DTypeEnum.Area) { ylo[ya] = Math.Min(ylo[ya], 0); yhi[ya] = Math.Max(yhi[ya], 0); }
                var list = grp.ChartData.SeriesList;
                for (int s = 0; s < list.Count; s++)
                {
                    var ser = list[s];
                    if (ser.Display == SeriesDisplayEnum.Exclude) continue;
                    PointF[] pts = ser.PointData.ToArray();
                    for (int i = 0; i < pts.Length; i++)
                    {
                        if (float.IsNaN(pts[i].X) || float.IsNaN(pts[i].Y)) continue;
                        xlo = Math.Min(xlo, pts[i].X); xhi = Math.Max(xhi, pts[i].X);
                        if (i > 0 && pts[i].X != pts[i - 1].X) spacing = Math.Min(spacing, Math.Abs(pts[i].X - pts[i - 1].X));
                        double y = Val(grp, s, i), v = y + Below(grp, s, i, y);
                        ylo[ya] = Math.Min(ylo[ya], v); yhi[ya] = Math.Max(yhi[ya], v);
                        foreach (var extra in new[] { ser.Y1, ser.Y2, ser.Y3 })
                            if (i < extra.Length && !double.IsNaN(extra.Values[i]) && grp.ChartType != Chart2DTypeEnum.Bubble)
                            { ylo[ya] = Math.Min(ylo[ya], extra.Values[i]); yhi[ya] = Math.Max(yhi[ya], extra.Values[i]); }
                    }
                }
            }
            if (double.IsInfinity(spacing)) spacing = 1;
            if (bars) { xlo -= spacing / 2; xhi += spacing / 2; }
            var area = chart.ChartArea;
            Range(area.AxisX, xlo, xhi, out xMin, out xMax);
            if (bars && area.AxisX.AutoMin) xMin = xlo;
            if (bars && area.AxisX.AutoMax) xMax = xhi;
            Range(area.AxisY, ylo[0], yhi[0], out yMin[0], out yMax[0]);
            if (double.IsInfinity(ylo[1])) { yMin[1] = yMin[0]; yMax[1] = yMax[0]; } else Range(area.AxisY2, ylo[1], yhi[1], out yMin[1], out yMax[1]);
            area.AxisX.Took(xMin, xMax); area.AxisY.Took(yMin[0], yMax[0]); area.AxisY2.Took(yMin[1], yMax[1]);

            DrawAxes(g, true);
            g.SetClip(plot);
            foreach (var grp in groups)
            {
                foreach (var t in grp.ChartData.TrendsList.Where(t => !t.PlotOverData)) DrawTrend(g, grp, t);
                DrawSeries(g, grp, spacing);
                foreach (var t in grp.ChartData.TrendsList.Where(t => t.PlotOverData)) DrawTrend(g, grp, t);
            }
            g.ResetClip();
        }

        void DrawAxes(Graphics g, bool scaled)
        {
            var area = chart.ChartArea;
            if (!scaled) { xMin = yMin[0] = yMin[1] = 0; xMax = yMax[0] = yMax[1] = 1; }
            int h = (int)Math.Ceiling(font.GetHeight(g));
            // Room for the annotations of the visible axes only: left for the value axis, below for
            // the category axis, half a label above and a little to the right where labels stick out.
            Axis vertical = area.Inverted ? area.AxisX : area.AxisY, horizontal = area.Inverted ? area.AxisY : area.AxisX;
            int left = vertical.Visible ? Labels(g, vertical, area.Inverted ? xMin : yMin[0], area.Inverted ? xMax : yMax[0]).Select(l => (int)g.MeasureString(l.Item2, font).Width).DefaultIfEmpty(0).Max() + 8 : 0;
            int bottom = horizontal.Visible ? (Math.Abs(horizontal.AnnotationRotation) >= 45
                ? Labels(g, horizontal, area.Inverted ? yMin[0] : xMin, area.Inverted ? yMax[0] : xMax).Select(l => (int)g.MeasureString(l.Item2, font).Width).DefaultIfEmpty(0).Max() : h) + 8 : 0;
            int right = area.AxisY2.Visible ? 40 : horizontal.Visible ? 8 : 0;
            plot = Rectangle.FromLTRB(plot.Left + left, plot.Top + (vertical.Visible ? h / 2 : 0), plot.Right - right, plot.Bottom - bottom);
            if (plot.Width < 1 || plot.Height < 1) return;
            var pa = area.PlotArea;
            var box = new Style { BackColor = pa.BackColor, BackColor2 = pa.BackColor2, ForeColor = pa.ForeColor, GradientStyle = pa.GradientStyle, HatchStyle = pa.HatchStyle };
            box.Border.BorderStyle = pa.Boxed ? BorderStyleEnum.Solid : BorderStyleEnum.None;
            FillBox(g, box, plot);
            foreach (var z in pa.AlarmZones.Where(z => z.Visible && scaled))
            {
                PointF a = Map(z.FarExtent > z.NearExtent ? z.NearExtent : xMin, z.LowerExtent, 0), c = Map(z.FarExtent > z.NearExtent ? z.FarExtent : xMax, z.UpperExtent, 0);
                var rect = RectangleF.FromLTRB(Math.Min(a.X, c.X), Math.Min(a.Y, c.Y), Math.Max(a.X, c.X), Math.Max(a.Y, c.Y));
                rect.Intersect(plot);
                using (Brush b = z.HasPattern ? new HatchBrush(z.PatternStyle, z.ForeColor, z.BackColor) : (Brush)new SolidBrush(z.BackColor))
                    g.FillRectangle(b, rect);
            }
            DrawAxis(g, area.AxisX, xMin, xMax, !area.Inverted, false);
            DrawAxis(g, area.AxisY, yMin[0], yMax[0], area.Inverted, false);
            if (area.AxisY2.Visible) DrawAxis(g, area.AxisY2, yMin[1], yMax[1], area.Inverted, true);
        }

        /// <summary>The annotations of an axis: its value labels, or numbers at a round step.</summary>
        IEnumerable<Tuple<double, string>> Labels(Graphics g, Axis a, double min, double max)
        {
            if (a.TickLabels == TickLabelsEnum.None) yield break;
            if (a.AnnoMethod == AnnotationMethodEnum.ValueLabels)
            {
                foreach (var v in a.ValueLabels) if (v.NumericValue >= min && v.NumericValue <= max) yield return Tuple.Create(v.NumericValue, v.Text);
                yield break;
            }
            double step = !a.AutoMajor && a.UnitMajor > 0 && (max - min) / a.UnitMajor < 200 ? a.UnitMajor : NiceStep(max - min);
            string fmt = a.AnnoFormat == FormatEnum.NumericManual || a.AnnoFormatString != "" ? a.AnnoFormatString : "G";
            double first = Math.Ceiling(min / step) * step;
            for (int k = 0; k <= 200 && first + k * step <= max + step * 1e-9; k++)
            {
                string text;
                double v = first + k * step;
                try { text = Math.Round(v, 10).ToString(fmt); } catch (FormatException) { text = v.ToString("G"); }
                yield return Tuple.Create(v, text);
            }
        }

        void DrawAxis(Graphics g, Axis a, double min, double max, bool alongBottom, bool far)
        {
            if (!a.Visible) return;
            var area = chart.ChartArea;
            using (var pen = new Pen(a.ForeColor, Math.Max(1, a.Thickness)))
            using (var grid = new Pen(Color.LightGray) { DashStyle = DashStyle.Dot })
            using (var brush = new SolidBrush(a.ForeColor))
            {
                if (alongBottom) g.DrawLine(pen, plot.Left, plot.Bottom, plot.Right, plot.Bottom);
                else g.DrawLine(pen, far ? plot.Right : plot.Left, plot.Top, far ? plot.Right : plot.Left, plot.Bottom);
                foreach (var l in Labels(g, a, min, max))
                {
                    double f = (l.Item1 - min) / (max - min);
                    if (a.Reversed) f = 1 - f;
                    SizeF sz = g.MeasureString(l.Item2, font);
                    if (alongBottom)
                    {
                        float x = (float)(plot.Left + f * plot.Width);
                        if (a.GridMajor.Visible) g.DrawLine(grid, x, plot.Top, x, plot.Bottom);
                        if (a.TickMajor != TickMarksEnum.None) g.DrawLine(pen, x, plot.Bottom - (a.TickMajor == TickMarksEnum.Outside ? 0 : 4), x, plot.Bottom + (a.TickMajor == TickMarksEnum.Inside ? 0 : 4));
                        var state = g.Save();
                        if (Math.Abs(a.AnnotationRotation) >= 45) { g.TranslateTransform(x + sz.Height / 2, plot.Bottom + 6); g.RotateTransform(90); g.DrawString(l.Item2, font, brush, 0, 0); }
                        else g.DrawString(l.Item2, font, brush, x - sz.Width / 2, plot.Bottom + 5);
                        g.Restore(state);
                    }
                    else
                    {
                        float y = (float)(plot.Bottom - f * plot.Height);
                        if (a.GridMajor.Visible) g.DrawLine(grid, plot.Left, y, plot.Right, y);
                        float edge = far ? plot.Right : plot.Left, dir = far ? 1 : -1;
                        if (a.TickMajor != TickMarksEnum.None) g.DrawLine(pen, edge, y, edge + dir * 4, y);
                        g.DrawString(l.Item2, font, brush, far ? edge + 5 : edge - 5 - sz.Width, y - sz.Height / 2);
                    }
                }
            }
        }

        static Pen LinePen(ChartLineStyle ls)
        {
            var p = new Pen(ls.Color, Math.Max(1, ls.Thickness));
            if (ls.Pattern == LinePatternEnum.Dot) p.DashStyle = DashStyle.Dot;
            else if (ls.Pattern == LinePatternEnum.DashDot) p.DashStyle = DashStyle.DashDot;
            return p;
        }

        static bool HasLine(ChartLineStyle ls) { return ls.Pattern != LinePatternEnum.None && ls.Pattern != LinePatternEnum.NullPen && ls.Thickness > 0; }

        void Add(ChartGroup grp, int s, int i, PointF anchor, RectangleF box)
        {
            hits.Add(new Hit { Group = grp.Index, Series = s, Point = i, Anchor = anchor, Box = box });
        }

        void DrawSeries(Graphics g, ChartGroup grp, double spacing)
        {
            var list = grp.ChartData.SeriesList;
            int ya = YAxisOf(grp);
            var area = chart.ChartArea;
            bool shadow = chart.VisualEffects.Styles.Count > 0 && chart.VisualEffects.Styles[0].Enabled;
            int shown = list.Count(Shown), slot = 0;
            Axis yAxis = ya == 0 ? area.AxisY : area.AxisY2;
            double baseY = Math.Max(yMin[ya], Math.Min(yAxis.AutoOrigin ? 0 : yAxis.Origin, yMax[ya]));
            var view = area.PlotArea.View3D;
            for (int s = 0; s < list.Count; s++)
            {
                var ser = list[s];
                if (!Shown(ser)) continue;
                PointF[] pts = ser.PointData.ToArray();
                var mapped = new List<PointF>();
                var bottoms = new List<PointF>();
                for (int i = 0; i < pts.Length; i++)
                {
                    if (float.IsNaN(pts[i].X) || float.IsNaN(pts[i].Y)) continue;
                    double y = Val(grp, s, i), below = Below(grp, s, i, y), top = below + y;
                    PointF p = Map(pts[i].X, top, ya);
                    switch (grp.ChartType)
                    {
                        case Chart2DTypeEnum.Bar:
                        case Chart2DTypeEnum.Histogram:
                        case Chart2DTypeEnum.Gantt:
                            {
                                double width = spacing * Math.Max(10, grp.Bar.ClusterWidth) / 100.0, x0 = pts[i].X - width / 2;
                                if (!grp.Stacked && grp.ChartType != Chart2DTypeEnum.Gantt) { width /= Math.Max(1, shown); x0 += width * slot; }
                                double from = grp.ChartType == Chart2DTypeEnum.Gantt && i < ser.Y1.Length ? ser.Y1.Values[i] : grp.Stacked ? below : baseY;
                                PointF a = Map(x0, from, ya), c = Map(x0 + width, top, ya);
                                var box = RectangleF.FromLTRB(Math.Min(a.X, c.X), Math.Min(a.Y, c.Y), Math.Max(a.X, c.X), Math.Max(a.Y, c.Y));
                                PointStyle st = null;
                                foreach (PointStyle pst in grp.ChartData.PointStylesList) if (pst.Selection == PointStyleSelectionEnum.SeriesPointIndex && pst.SeriesIndex == s && pst.PointIndex == i && !pst.FillStyle.Color1.IsEmpty) st = pst;
                                Color color = st != null ? st.FillStyle.Color1 : Fill(ser);
                                if (shadow) using (var sb = new SolidBrush(Color.FromArgb(60, Color.Black))) g.FillRectangle(sb, box.X + 3, box.Y + 3, box.Width, box.Height);
                                if (grp.Use3D && view.Depth > 0)
                                {
                                    // Depth drawn as a darker side and a lighter top, offset up and to the right.
                                    float dd = Math.Min(box.Width, box.Height + 20) * Math.Min(100, view.Depth) / 200f;
                                    var side = new[] { new PointF(box.Right, box.Bottom), new PointF(box.Right + dd, box.Bottom - dd), new PointF(box.Right + dd, box.Top - dd), new PointF(box.Right, box.Top) };
                                    var lid = new[] { new PointF(box.Left, box.Top), new PointF(box.Right, box.Top), new PointF(box.Right + dd, box.Top - dd), new PointF(box.Left + dd, box.Top - dd) };
                                    using (var b = new SolidBrush(System.Windows.Forms.ControlPaint.Dark(color, 0.1f))) g.FillPolygon(b, side);
                                    using (var b = new SolidBrush(System.Windows.Forms.ControlPaint.Light(color))) g.FillPolygon(b, lid);
                                }
                                using (var b = FillBrush(ser.FillStyle, color, box)) g.FillRectangle(b, box);
                                if (grp.ShowOutline) g.DrawRectangle(Pens.Black, box.X, box.Y, box.Width, box.Height);
                                Add(grp, s, i, area.Inverted ? new PointF(c.X, (a.Y + c.Y) / 2) : new PointF((a.X + c.X) / 2, c.Y), box);
                                continue;
                            }
                        case Chart2DTypeEnum.HiLo:
                        case Chart2DTypeEnum.HiLoOpenClose:
                        case Chart2DTypeEnum.Candle:
                            {
                                double lo = i < ser.Y1.Length ? ser.Y1.Values[i] : pts[i].Y;
                                PointF hiP = Map(pts[i].X, pts[i].Y, ya), loP = Map(pts[i].X, lo, ya);
                                using (var pen = new Pen(ser.LineStyle.Color, Math.Max(1, ser.LineStyle.Thickness))) g.DrawLine(pen, hiP, loP);
                                if (grp.ChartType != Chart2DTypeEnum.HiLo && i < ser.Y3.Length)
                                {
                                    PointF open = Map(pts[i].X, ser.Y2.Values[i], ya), close = Map(pts[i].X, ser.Y3.Values[i], ya);
                                    float w = (float)(plot.Width * spacing / (xMax - xMin) / 4);
                                    if (grp.ChartType == Chart2DTypeEnum.Candle)
                                        using (var b = new SolidBrush(ser.Y3.Values[i] >= ser.Y2.Values[i] ? Color.White : Fill(ser)))
                                        {
                                            var box = RectangleF.FromLTRB(open.X - w, Math.Min(open.Y, close.Y), open.X + w, Math.Max(open.Y, close.Y));
                                            g.FillRectangle(b, box); g.DrawRectangle(Pens.Black, box.X, box.Y, box.Width, box.Height);
                                        }
                                    else using (var pen = new Pen(ser.LineStyle.Color)) { g.DrawLine(pen, open.X - w, open.Y, open.X, open.Y); g.DrawLine(pen, close.X, close.Y, close.X + w, close.Y); }
                                }
                                Add(grp, s, i, hiP, RectangleF.FromLTRB(Math.Min(hiP.X, loP.X) - 3, Math.Min(hiP.Y, loP.Y), Math.Max(hiP.X, loP.X) + 3, Math.Max(hiP.Y, loP.Y)));
                                continue;
                            }
                    }
                    mapped.Add(p);
                    bottoms.Add(Map(pts[i].X, grp.Stacked ? below : baseY, ya));
                    float size = ser.SymbolStyle.Size;
                    if (grp.ChartType == Chart2DTypeEnum.Bubble)
                    {
                        double maxSize = ser.Y1.Values.Where(v => !double.IsNaN(v)).Select(Math.Abs).DefaultIfEmpty(1).Max();
                        size = (float)(grp.Bubble.MinimumSize + (grp.Bubble.MaximumSize - grp.Bubble.MinimumSize) * (i < ser.Y1.Length && maxSize > 0 ? Math.Abs(ser.Y1.Values[i]) / maxSize : 0.5));
                    }
                    Add(grp, s, i, p, new RectangleF(p.X - size / 2, p.Y - size / 2, size, size));
                }
                if (grp.ChartType == Chart2DTypeEnum.Area && mapped.Count > 1)
                {
                    var poly = mapped.Concat(Enumerable.Reverse(bottoms)).ToArray();
                    using (var b = FillBrush(ser.FillStyle, Color.FromArgb(200, Fill(ser)), plot)) g.FillPolygon(b, poly);
                }
                if (mapped.Count > 1 && HasLine(ser.LineStyle) && grp.ChartType != Chart2DTypeEnum.Bubble)
                    using (var pen = LinePen(ser.LineStyle))
                    {
                        if (grp.ChartType == Chart2DTypeEnum.Step)
                        {
                            var steps = new List<PointF>();
                            for (int k = 0; k < mapped.Count; k++) { if (k > 0) steps.Add(area.Inverted ? new PointF(mapped[k - 1].X, mapped[k].Y) : new PointF(mapped[k].X, mapped[k - 1].Y)); steps.Add(mapped[k]); }
                            g.DrawLines(pen, steps.ToArray());
                        }
                        else g.DrawLines(pen, mapped.ToArray());
                    }
                foreach (var h in hits.Where(h => h.Group == grp.Index && h.Series == s && mapped.Contains(h.Anchor)))
                    DrawSymbol(g, ser.SymbolStyle, h.Box, grp.ChartType == Chart2DTypeEnum.Bubble);
                slot++;
            }
        }

        static void DrawSymbol(Graphics g, ChartSymbolStyle st, RectangleF r, bool bubble)
        {
            SymbolShapeEnum shape = bubble && st.Shape == SymbolShapeEnum.None ? SymbolShapeEnum.Dot : st.Shape;
            if (shape == SymbolShapeEnum.None || r.Width < 1) return;
            using (var b = new SolidBrush(bubble ? Color.FromArgb(160, st.Color) : st.Color))
            using (var p = new Pen(st.Color))
            {
                float cx = r.X + r.Width / 2, cy = r.Y + r.Height / 2;
                PointF[] tri = { new PointF(cx, r.Top), new PointF(r.Right, r.Bottom), new PointF(r.Left, r.Bottom) };
                PointF[] inv = { new PointF(cx, r.Bottom), new PointF(r.Right, r.Top), new PointF(r.Left, r.Top) };
                PointF[] dia = { new PointF(cx, r.Top), new PointF(r.Right, cy), new PointF(cx, r.Bottom), new PointF(r.Left, cy) };
                switch (shape)
                {
                    case SymbolShapeEnum.Box: case SymbolShapeEnum.Square: g.FillRectangle(b, r); break;
                    case SymbolShapeEnum.Tri: g.FillPolygon(b, tri); break;
                    case SymbolShapeEnum.OpenTri: g.DrawPolygon(p, tri); break;
                    case SymbolShapeEnum.InvertedTri: g.FillPolygon(b, inv); break;
                    case SymbolShapeEnum.OpenInvertedTri: g.DrawPolygon(p, inv); break;
                    case SymbolShapeEnum.Diamond: g.FillPolygon(b, dia); break;
                    case SymbolShapeEnum.OpenDiamond: g.DrawPolygon(p, dia); break;
                    case SymbolShapeEnum.Circle: g.DrawEllipse(p, r); break;
                    case SymbolShapeEnum.HorizontalLine: g.DrawLine(p, r.Left, cy, r.Right, cy); break;
                    case SymbolShapeEnum.VerticalLine: g.DrawLine(p, cx, r.Top, cx, r.Bottom); break;
                    case SymbolShapeEnum.Cross: g.DrawLine(p, r.Left, cy, r.Right, cy); g.DrawLine(p, cx, r.Top, cx, r.Bottom); break;
                    case SymbolShapeEnum.DiagCross: g.DrawLine(p, r.Left, r.Top, r.Right, r.Bottom); g.DrawLine(p, r.Left, r.Bottom, r.Right, r.Top); break;
                    case SymbolShapeEnum.Star: g.DrawLine(p, r.Left, cy, r.Right, cy); g.DrawLine(p, cx, r.Top, cx, r.Bottom); g.DrawLine(p, r.Left, r.Top, r.Right, r.Bottom); g.DrawLine(p, r.Left, r.Bottom, r.Right, r.Top); break;
                    default: g.FillEllipse(b, r); break;
                }
                if (st.OutlineWidth > 0 && st.OutlineColor.A > 0) using (var o = new Pen(st.OutlineColor, st.OutlineWidth)) g.DrawRectangle(o, r.X, r.Y, r.Width, r.Height);
            }
        }

        /// <summary>Trend of one series by least squares (Polynom, Fourier: a line; Exponent, Logarithmic, Power: the line of the transformed values) or its average, minimum, maximum or moving average.</summary>
        void DrawTrend(Graphics g, ChartGroup grp, TrendLine t)
        {
            if (t.SeriesIndex < 0 || t.SeriesIndex >= grp.ChartData.SeriesList.Count) return;
            var pts = grp.ChartData.SeriesList[t.SeriesIndex].PointData.Where(p => !float.IsNaN(p.X) && !float.IsNaN(p.Y)).ToList();
            if (pts.Count == 0) return;
            int ya = YAxisOf(grp);
            var line = new List<PointF>();
            double first = pts.Min(p => p.X), last = pts.Max(p => p.X) + t.ForecastForward;
            switch (t.TrendLineType)
            {
                case TrendLineTypeEnum.Average: case TrendLineTypeEnum.Min: case TrendLineTypeEnum.Minimum: case TrendLineTypeEnum.Max: case TrendLineTypeEnum.Maximum:
                    double level = t.TrendLineType == TrendLineTypeEnum.Average ? pts.Average(p => p.Y)
                        : t.TrendLineType == TrendLineTypeEnum.Min || t.TrendLineType == TrendLineTypeEnum.Minimum ? pts.Min(p => p.Y) : pts.Max(p => p.Y);
                    line.Add(Map(first, level, ya)); line.Add(Map(last, level, ya)); break;
                case TrendLineTypeEnum.MovingAverage:
                    for (int i = 1; i < pts.Count; i++) line.Add(Map(pts[i].X, (pts[i].Y + pts[i - 1].Y) / 2, ya)); break;
                default:
                    bool logX = t.TrendLineType == TrendLineTypeEnum.Logarithmic || t.TrendLineType == TrendLineTypeEnum.Power;
                    bool logY = t.TrendLineType == TrendLineTypeEnum.Exponent || t.TrendLineType == TrendLineTypeEnum.Power;
                    var use = pts.Where(p => (!logX || p.X > 0) && (!logY || p.Y > 0)).Select(p => new { X = logX ? Math.Log(p.X) : p.X, Y = logY ? Math.Log(p.Y) : p.Y }).ToList();
                    if (use.Count < 2) return;
                    double mx = use.Average(p => p.X), my = use.Average(p => p.Y), sxx = use.Sum(p => (p.X - mx) * (p.X - mx));
                    double slope = sxx == 0 ? 0 : use.Sum(p => (p.X - mx) * (p.Y - my)) / sxx, icpt = my - slope * mx;
                    for (int k = 0; k <= 40; k++)
                    {
                        double x = first + (last - first) * k / 40;
                        if (logX && x <= 0) continue;
                        double y = icpt + slope * (logX ? Math.Log(x) : x);
                        line.Add(Map(x, logY ? Math.Exp(y) : y, ya));
                    }
                    break;
            }
            if (line.Count > 1) using (var pen = LinePen(t.LineStyle)) g.DrawLines(pen, line.ToArray());
        }

        // ---------- pie and radial charts ----------

        /// <summary>One pie per point index; each shown series is a slice of it.</summary>
        void DrawPies(Graphics g, ChartGroup grp)
        {
            var list = grp.ChartData.SeriesList;
            int points = list.Where(Shown).Select(s => s.Y.Length).DefaultIfEmpty(0).Max();
            if (points == 0) return;
            int cols = (int)Math.Ceiling(Math.Sqrt(points)), rows = (int)Math.Ceiling(points / (double)cols);
            float cw = plot.Width / (float)cols, ch = plot.Height / (float)rows;
            bool shadow = chart.VisualEffects.Styles.Count > 0 && chart.VisualEffects.Styles[0].Enabled;
            for (int i = 0; i < points; i++)
            {
                float d = Math.Max(4, Math.Min(cw, ch) - 24);
                var rect = new RectangleF(plot.Left + (i % cols) * cw + (cw - d) / 2, plot.Top + (i / cols) * ch + (ch - d) / 2, d, d);
                double total = 0;
                foreach (var s in list) if (Shown(s) && i < s.Y.Length && !double.IsNaN(s.Y.Values[i])) total += Math.Abs(s.Y.Values[i]);
                if (total <= 0) continue;
                if (shadow) using (var sb = new SolidBrush(Color.FromArgb(60, Color.Black))) g.FillEllipse(sb, rect.X + 4, rect.Y + 4, d, d);
                float start = -90 + grp.Pie.Start;
                for (int s = 0; s < list.Count; s++)
                {
                    var ser = list[s];
                    if (!Shown(ser) || i >= ser.Y.Length || double.IsNaN(ser.Y.Values[i])) continue;
                    float sweep = (float)(360 * Math.Abs(ser.Y.Values[i]) / total);
                    if (sweep <= 0) continue;
                    var path = new GraphicsPath();
                    path.AddPie(rect.X, rect.Y, rect.Width, rect.Height, start, Math.Min(sweep, 359.99f));
                    using (var b = FillBrush(ser.FillStyle, Fill(ser), rect)) g.FillPath(b, path);
                    if (grp.ShowOutline) g.DrawPath(Pens.Black, path);
                    float hole = d * Math.Max(0, Math.Min(95, grp.Pie.InnerRadius)) / 100f;
                    if (hole > 0) using (var b = new SolidBrush(chart.BackColor)) g.FillEllipse(b, rect.X + (d - hole) / 2, rect.Y + (d - hole) / 2, hole, hole);
                    double mid = (start + sweep / 2) * Math.PI / 180;
                    var anchor = new PointF(rect.X + d / 2 + (float)(Math.Cos(mid) * d / 2), rect.Y + d / 2 + (float)(Math.Sin(mid) * d / 2));
                    hits.Add(new Hit { Group = grp.Index, Series = s, Point = i, Anchor = anchor, Box = rect, Shape = path });
                    start += sweep;
                }
            }
        }

        /// <summary>Radar: points on evenly spaced spokes; polar: X is the angle in degrees. Y is the distance from the centre.</summary>
        void DrawRadar(Graphics g, ChartGroup grp)
        {
            var list = grp.ChartData.SeriesList;
            bool polar = grp.ChartType == Chart2DTypeEnum.Polar;
            var all = list.Where(Shown).SelectMany(s => s.PointData).Where(p => !float.IsNaN(p.Y)).ToList();
            if (all.Count == 0) return;
            double lo, hi;
            Range(chart.ChartArea.AxisY, Math.Min(0, all.Min(p => p.Y)), all.Max(p => p.Y), out lo, out hi);
            int spokes = list.Where(Shown).Select(s => s.Length).DefaultIfEmpty(1).Max();
            float radius = Math.Min(plot.Width, plot.Height) / 2f - 10;
            var c = new PointF(plot.Left + plot.Width / 2f, plot.Top + plot.Height / 2f);
            Func<double, double, PointF> at = (angle, v) =>
            {
                double rr = radius * (v - lo) / (hi - lo), a = (angle - 90) * Math.PI / 180;
                return new PointF(c.X + (float)(rr * Math.Cos(a)), c.Y + (float)(rr * Math.Sin(a)));
            };
            using (var grid = new Pen(Color.LightGray))
            using (var tb = new SolidBrush(chart.ForeColor))
            {
                double step = NiceStep(hi - lo);
                for (int k = 1; k <= 50 && lo + k * step <= hi + step * 1e-9; k++)
                {
                    double v = lo + k * step;
                    float rr = (float)(radius * (v - lo) / (hi - lo));
                    g.DrawEllipse(grid, c.X - rr, c.Y - rr, 2 * rr, 2 * rr);
                    g.DrawString(Math.Round(v, 10).ToString("G"), font, tb, c.X + 2, c.Y - rr);
                }
                for (int k = 0; k < (polar ? 12 : spokes); k++) g.DrawLine(grid, c, at(k * 360.0 / (polar ? 12 : spokes), hi));
                var labels = chart.ChartArea.AxisX.ValueLabels;
                for (int k = 0; k < spokes && !polar; k++)
                {
                    var v = labels.FirstOrDefault(l => (int)Math.Round(l.NumericValue) == k + 1);
                    if (v != null) { PointF p = at(k * 360.0 / spokes, hi); g.DrawString(v.Text, font, tb, p.X + (p.X < c.X ? -g.MeasureString(v.Text, font).Width : 2), p.Y - 6); }
                }
            }
            for (int s = 0; s < list.Count; s++)
            {
                var ser = list[s];
                if (!Shown(ser)) continue;
                PointF[] pts = ser.PointData.ToArray();
                var mapped = new List<PointF>();
                for (int i = 0; i < pts.Length; i++)
                {
                    if (float.IsNaN(pts[i].Y)) continue;
                    PointF p = at(polar ? pts[i].X : i * 360.0 / spokes, pts[i].Y);
                    mapped.Add(p);
                    float size = ser.SymbolStyle.Size;
                    Add(grp, s, i, p, new RectangleF(p.X - size / 2, p.Y - size / 2, size, size));
                    DrawSymbol(g, ser.SymbolStyle, new RectangleF(p.X - size / 2, p.Y - size / 2, size, size), false);
                }
                if (mapped.Count > 1 && HasLine(ser.LineStyle))
                    using (var pen = LinePen(ser.LineStyle)) { if (polar) g.DrawLines(pen, mapped.ToArray()); else g.DrawPolygon(pen, mapped.ToArray()); }
            }
        }

        // ---------- chart labels ----------

        void DrawLabels(Graphics g)
        {
            foreach (var l in chart.ChartLabels.LabelsCollection)
            {
                if (!l.Visible || string.IsNullOrEmpty(l.Text)) continue;
                // Both attach methods anchor the label at the drawn point (DataIndex, DataIndexY).
                var d = l.AttachMethodData;
                var at = hits.FirstOrDefault(x => x.Group == d.GroupIndex && x.Series == d.SeriesIndex && x.Point == d.PointIndex);
                if (at == null) continue;
                PointF anchor = at.Anchor;
                Font f = StyleFont(l.Style);
                SizeF sz = g.MeasureString(l.Text, f);
                if (IsVertical(l.Style.Rotation)) sz = new SizeF(sz.Height, sz.Width);
                float dx = 0, dy = 0, off = l.Offset;
                switch (l.Compass)
                {
                    case LabelCompassEnum.North: dy = -off - sz.Height / 2; break;
                    case LabelCompassEnum.South: dy = off + sz.Height / 2; break;
                    case LabelCompassEnum.East: dx = off + sz.Width / 2; break;
                    case LabelCompassEnum.West: dx = -off - sz.Width / 2; break;
                    case LabelCompassEnum.NorthEast: dx = off + sz.Width / 2; dy = -off - sz.Height / 2; break;
                    case LabelCompassEnum.NorthWest: dx = -off - sz.Width / 2; dy = -off - sz.Height / 2; break;
                    case LabelCompassEnum.SouthEast: dx = off + sz.Width / 2; dy = off + sz.Height / 2; break;
                    case LabelCompassEnum.SouthWest: dx = -off - sz.Width / 2; dy = off + sz.Height / 2; break;
                    case LabelCompassEnum.Radial:
                    case LabelCompassEnum.RadialText:
                        var h = hits.FirstOrDefault(x => x.Shape != null && x.Anchor == anchor);
                        PointF c = h != null ? new PointF(h.Box.X + h.Box.Width / 2, h.Box.Y + h.Box.Height / 2) : new PointF(plot.Left + plot.Width / 2f, plot.Top + plot.Height / 2f);
                        double len = Math.Max(1, Math.Sqrt((anchor.X - c.X) * (anchor.X - c.X) + (anchor.Y - c.Y) * (anchor.Y - c.Y)));
                        dx = (float)((anchor.X - c.X) / len * (off + sz.Width / 2)); dy = (float)((anchor.Y - c.Y) / len * (off + sz.Height / 2)); break;
                }
                var box = new RectangleF(anchor.X + dx - sz.Width / 2, anchor.Y + dy - sz.Height / 2, sz.Width, sz.Height);
                if (l.Connected && off != 0) using (var p = new Pen(l.Style.ForeColor)) g.DrawLine(p, anchor, new PointF(anchor.X + dx * 0.6f, anchor.Y + dy * 0.6f));
                DrawText(g, l.Text, f, l.Style, box, AlignHorzEnum.Center);
            }
        }

        // ---------- hit tests (from the last drawing) ----------

        internal ChartRegionEnum RegionAt(Point p)
        {
            if (legendBox.Contains(p)) return ChartRegionEnum.Legend;
            if (headerBox.Contains(p)) return ChartRegionEnum.Header;
            if (footerBox.Contains(p)) return ChartRegionEnum.Footer;
            if (plot.Contains(p)) return ChartRegionEnum.PlotArea;
            if (p.X >= plot.Left && p.X <= plot.Right && p.Y > plot.Bottom && p.Y < bounds.Bottom) return chart.ChartArea.Inverted ? ChartRegionEnum.AxisY : ChartRegionEnum.AxisX;
            if (p.Y >= plot.Top && p.Y <= plot.Bottom && p.X < plot.Left && p.X >= bounds.Left) return chart.ChartArea.Inverted ? ChartRegionEnum.AxisX : ChartRegionEnum.AxisY;
            return bounds.Contains(p) ? ChartRegionEnum.ChartArea : ChartRegionEnum.Chart;
        }

        internal bool LegendEntryAt(Point p, ref int groupIndex, ref int seriesIndex)
        {
            var h = legendHits.FirstOrDefault(x => x.Box.Contains(p));
            if (h == null) return false;
            groupIndex = h.Group; seriesIndex = h.Series;
            return true;
        }

        internal bool NearestPoint(ChartGroup grp, Point p, CoordinateFocusEnum focus, ref int seriesIndex, ref int pointIndex, ref int distance)
        {
            Hit best = null; double bestD = double.MaxValue;
            foreach (var h in hits.Where(x => x.Group == grp.Index))
            {
                bool inside = h.Shape != null ? h.Shape.IsVisible(p) : h.Box.Contains(p);
                double dx = Math.Abs(p.X - h.Anchor.X), dy = Math.Abs(p.Y - h.Anchor.Y);
                double dist = inside ? 0 : h.Shape != null ? double.MaxValue : focus == CoordinateFocusEnum.XCoord ? dx : focus == CoordinateFocusEnum.YCoord ? dy : Math.Sqrt(dx * dx + dy * dy);
                if (dist < bestD) { bestD = dist; best = h; }
            }
            if (best == null) return false;
            seriesIndex = best.Series; pointIndex = best.Point; distance = (int)Math.Round(bestD);
            return true;
        }
    }
}
