// Stand-in for the ComponentOne grid: layout, scrolling, painting, mouse and keyboard.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGridBase
    {
        HScrollBar hBar;
        VScrollBar vBar;
        int[] rowPos = new int[1], colPos = new int[1];
        bool layoutDirty = true;
        int scrollX, scrollY;
        int mouseRow = -1, mouseCol = -1;
        ScrollBars scrollBars = ScrollBars.Both;
        // mouse gesture state
        enum Gesture { None, Select, ResizeCol, ResizeRow, DragCol, DragRow, Header, FreezeCol }
        Gesture gesture;
        int gestureIndex, gestureStart, gestureOrigSize;
        Point downPoint;
        int sortCol = -1;
        string searchText = "";
        DateTime searchTime;
        ToolTip cellTip;
        SortFlags sortOrder;

        void InitView()
        {
            hBar = new HScrollBar { Dock = DockStyle.Bottom, Visible = false, Cursor = Cursors.Default };
            vBar = new VScrollBar { Dock = DockStyle.Right, Visible = false, Cursor = Cursors.Default };
            hBar.Scroll += (s, e) => { scrollX = hBar.Value; Invalidate(); };
            vBar.Scroll += (s, e) => { scrollY = vBar.Value; Invalidate(); };
            Controls.Add(hBar); Controls.Add(vBar);
        }

        public ScrollBars ScrollBars { get { return scrollBars; } set { scrollBars = value; LayoutChanged(); } }

        /// <summary>Row under the mouse, -1 when none.</summary>
        [System.ComponentModel.Browsable(false)]
        public int MouseRow { get { return mouseRow; } }
        [System.ComponentModel.Browsable(false)]
        public int MouseCol { get { return mouseCol; } }

        internal void LayoutChanged()
        {
            layoutDirty = true;
            if (Redraw) Invalidate();
        }

        int BorderWidth { get { return BorderStyle == Util.BaseControls.BorderStyleEnum.None ? 0 : BorderStyle == Util.BaseControls.BorderStyleEnum.FixedSingle ? 1 : 2; } }

        /// <summary>The part of the control that shows cells.</summary>
        Rectangle DataArea
        {
            get
            {
                int b = BorderWidth;
                return new Rectangle(b, b, Math.Max(0, ClientSize.Width - 2 * b - (vBar.Visible ? vBar.Width : 0)), Math.Max(0, ClientSize.Height - 2 * b - (hBar.Visible ? hBar.Height : 0)));
            }
        }

        void EnsureLayout()
        {
            if (!layoutDirty) return;
            layoutDirty = false;
            rowPos = Positions(rows.items.Count, i => rows.items[i].HeightDisplay);
            colPos = Positions(cols.items.Count, i => cols.items[i].WidthDisplay);
            UpdateScrollBars();
        }

        static int[] Positions(int count, Func<int, int> size)
        {
            var p = new int[count + 1];
            for (int i = 0; i < count; i++) p[i + 1] = p[i] + size(i);
            return p;
        }

        int FixedRowCount { get { return Math.Min(rows.Count, rows.Fixed + rows.Frozen); } }
        int FixedColCount { get { return Math.Min(cols.Count, cols.Fixed + cols.Frozen); } }
        int FixedHeight { get { return rowPos[FixedRowCount]; } }
        int FixedWidth { get { return colPos[FixedColCount]; } }

        void UpdateScrollBars()
        {
            int totalW = colPos[colPos.Length - 1], totalH = rowPos[rowPos.Length - 1];
            int b = 2 * BorderWidth;
            int w = ClientSize.Width - b, h = ClientSize.Height - b;
            bool needH = false, needV = false;
            for (int pass = 0; pass < 2; pass++)
            {
                needH = (scrollBars & ScrollBars.Horizontal) != 0 && totalW > w - (needV ? vBar.Width : 0);
                needV = (scrollBars & ScrollBars.Vertical) != 0 && totalH > h - (needH ? hBar.Height : 0);
            }
            hBar.Visible = needH; vBar.Visible = needV;
            Rectangle a = DataArea;
            SetBar(hBar, totalW - FixedWidth, a.Width - FixedWidth, ref scrollX);
            SetBar(vBar, totalH - FixedHeight, a.Height - FixedHeight, ref scrollY);
        }

        static void SetBar(ScrollBar bar, int content, int view, ref int pos)
        {
            view = Math.Max(1, view);
            int max = Math.Max(0, content - view);
            pos = Math.Max(0, Math.Min(pos, max));
            if (!bar.Visible) { pos = 0; return; }
            bar.Minimum = 0;
            bar.LargeChange = view;
            bar.SmallChange = 17;
            bar.Maximum = Math.Max(0, content - 1);
            bar.Value = pos;
        }

        protected override void OnResize(EventArgs e) { base.OnResize(e); LayoutChanged(); }

        int ColX(int c) { Rectangle a = DataArea; return a.X + colPos[c] - (c < FixedColCount ? 0 : scrollX); }
        int RowY(int r) { Rectangle a = DataArea; return a.Y + rowPos[r] - (r < FixedRowCount ? 0 : scrollY); }

        int ColWidth(int c)
        {
            int w = colPos[c + 1] - colPos[c];
            if (extendLastCol && c == LastVisibleCol())
            {
                int fill = DataArea.Right - (ColX(c) + w);
                if (fill > 0) w += fill;
            }
            return w;
        }

        int LastVisibleCol()
        {
            for (int c = cols.Count - 1; c >= 0; c--) if (cols.items[c].Visible) return c;
            return -1;
        }

        /// <summary>The cell's rectangle in the control (merged cells give the whole range).</summary>
        public Rectangle GetCellRect(int row, int col)
        {
            EnsureLayout();
            if (row < 0 || col < 0 || row >= rows.Count || col >= cols.Count) return Rectangle.Empty;
            return new Rectangle(ColX(col), RowY(row), ColWidth(col), rowPos[row + 1] - rowPos[row]);
        }

        Rectangle RangeRect(CellRange rg)
        {
            int x = ColX(rg.LeftCol), y = RowY(rg.TopRow);
            int r = ColX(rg.RightCol) + ColWidth(rg.RightCol), b = RowY(rg.BottomRow) + rowPos[rg.BottomRow + 1] - rowPos[rg.BottomRow];
            return new Rectangle(x, y, r - x, b - y);
        }

        /// <summary>Scrolls so that the cell is in view.</summary>
        public void ShowCell(int row, int col)
        {
            EnsureLayout();
            Rectangle a = DataArea;
            if (row >= FixedRowCount && row < rows.Count)
            {
                int top = rowPos[row] - FixedHeight, bottom = rowPos[row + 1] - FixedHeight, view = a.Height - FixedHeight;
                if (top < scrollY) scrollY = top; else if (bottom > scrollY + view) scrollY = Math.Min(top, bottom - view);
            }
            if (col >= FixedColCount && col < cols.Count)
            {
                int left = colPos[col] - FixedWidth, right = colPos[col + 1] - FixedWidth, view = a.Width - FixedWidth;
                if (left < scrollX) scrollX = left; else if (right > scrollX + view) scrollX = Math.Min(left, right - view);
            }
            layoutDirty = true;
            Invalidate();
        }

        /// <summary>Index of the item whose span holds logical position p (from index 'from' on), -1 if none.</summary>
        static int Find(int[] pos, int from, int p)
        {
            int lo = from, hi = pos.Length - 2;
            if (hi < lo || p < pos[lo] || p >= pos[hi + 1]) return -1;
            while (lo < hi)
            {
                int mid = (lo + hi + 1) / 2;
                if (pos[mid] <= p) lo = mid; else hi = mid - 1;
            }
            // skip zero-size (hidden) items
            while (lo + 1 < pos.Length - 1 && pos[lo + 1] == pos[lo] && pos[lo + 1] <= p) lo++;
            return lo;
        }

        int HitRow(int y)
        {
            EnsureLayout();
            int ly = y - DataArea.Y;
            if (ly < 0) return -1;
            if (ly < FixedHeight) return Find(rowPos, 0, ly);
            return Find(rowPos, FixedRowCount, ly + scrollY);
        }

        int HitCol(int x)
        {
            EnsureLayout();
            int lx = x - DataArea.X;
            if (lx < 0) return -1;
            if (lx < FixedWidth) return Find(colPos, 0, lx);
            int c = Find(colPos, FixedColCount, lx + scrollX);
            if (c < 0 && extendLastCol && lx + scrollX >= colPos[colPos.Length - 1]) c = LastVisibleCol();
            return c;
        }

        // ---------------- painting ----------------
        protected override void OnPaint(PaintEventArgs e)
        {
            if (!Redraw) return;
            EnsureLayout();
            Graphics g = e.Graphics;
            Rectangle a = DataArea;
            g.Clear(styles.EmptyArea.BackColor);
            if (BackgroundImage != null) PaintBackgroundImage(g, a);
            int fr = FixedRowCount, fc = FixedColCount, fh = FixedHeight, fw = FixedWidth;
            var scrollRows = new Rectangle(a.X, a.Y + fh, a.Width, a.Height - fh);
            var scrollCols = new Rectangle(a.X + fw, a.Y, a.Width - fw, a.Height);
            PaintZone(g, Rectangle.Intersect(scrollRows, scrollCols), fr, rows.Count, fc, cols.Count, true, true);
            PaintZone(g, Rectangle.Intersect(scrollRows, new Rectangle(a.X, a.Y, fw, a.Height)), fr, rows.Count, 0, fc, true, false);
            PaintZone(g, Rectangle.Intersect(scrollCols, new Rectangle(a.X, a.Y, a.Width, fh)), 0, fr, fc, cols.Count, false, true);
            PaintZone(g, new Rectangle(a.X, a.Y, Math.Min(fw, a.Width), Math.Min(fh, a.Height)), 0, fr, 0, fc, false, false);
            if (gesture == Gesture.DragCol || gesture == Gesture.DragRow) PaintDropMark(g);
            if (BorderWidth > 0)
            {
                var r = new Rectangle(0, 0, ClientSize.Width, ClientSize.Height);
                if (BorderWidth == 1) ControlPaint.DrawBorder(g, r, SystemColors.ControlDark, ButtonBorderStyle.Solid);
                else ControlPaint.DrawBorder3D(g, r, BorderStyle == Util.BaseControls.BorderStyleEnum.Light3D ? Border3DStyle.SunkenOuter : Border3DStyle.Sunken);
            }
            if (vBar.Visible && hBar.Visible)
                g.FillRectangle(SystemBrushes.Control, vBar.Left, hBar.Top, vBar.Width, hBar.Height);
            base.OnPaint(e);
        }

        void PaintBackgroundImage(Graphics g, Rectangle a)
        {
            Image img = BackgroundImage;
            switch (BackgroundImageLayout)
            {
                case ImageLayout.Stretch: g.DrawImage(img, a); break;
                case ImageLayout.Center: g.DrawImage(img, a.X + (a.Width - img.Width) / 2, a.Y + (a.Height - img.Height) / 2, img.Width, img.Height); break;
                case ImageLayout.Zoom: g.DrawImage(img, ImageRect(a, img.Size, ImageAlignEnum.Scale)); break;
                case ImageLayout.Tile:
                    for (int y = a.Y; y < a.Bottom; y += Math.Max(1, img.Height))
                        for (int x = a.X; x < a.Right; x += Math.Max(1, img.Width)) g.DrawImage(img, x, y, img.Width, img.Height);
                    break;
                default: g.DrawImage(img, a.X, a.Y, img.Width, img.Height); break;
            }
        }

        void PaintZone(Graphics g, Rectangle clip, int r0, int r1, int c0, int c1, bool scrollR, bool scrollC)
        {
            if (clip.Width <= 0 || clip.Height <= 0 || r0 >= r1 || c0 >= c1) return;
            int first = scrollR ? Math.Max(r0, HitRowFrom(clip.Top, r0)) : r0;
            int firstC = scrollC ? Math.Max(c0, HitColFrom(clip.Left, c0)) : c0;
            GraphicsState state = g.Save();
            g.SetClip(clip);
            var painted = new HashSet<long>();
            for (int r = first; r < r1; r++)
            {
                if (RowY(r) > clip.Bottom) break;
                if (rowPos[r + 1] == rowPos[r]) continue;
                for (int c = firstC; c < c1; c++)
                {
                    int x = ColX(c);
                    if (x > clip.Right) break;
                    if (colPos[c + 1] == colPos[c]) continue;
                    CellRange rg = GetMergedRange(r, c);
                    Rectangle rect;
                    int pr = r, pc = c;
                    if (!rg.IsSingleCell)
                    {
                        long key = ((long)rg.TopRow << 32) | (uint)rg.LeftCol;
                        if (!painted.Add(key)) continue;
                        rect = RangeRect(rg);
                        pr = rg.TopRow; pc = rg.LeftCol;
                    }
                    else rect = new Rectangle(x, RowY(r), ColWidth(c), rowPos[r + 1] - rowPos[r]);
                    PaintCellAt(g, pr, pc, rect, rg);
                }
            }
            g.Restore(state);
        }

        int HitRowFrom(int y, int min) { int ly = y - DataArea.Y + scrollY; int r = Find(rowPos, min, ly); return r < 0 ? min : r; }
        int HitColFrom(int x, int min) { int lx = x - DataArea.X + scrollX; int c = Find(colPos, min, lx); return c < 0 ? min : c; }

        /// <summary>Whether the cell is painted with the Highlight style.</summary>
        public virtual bool IsCellHighlighted(int r, int c)
        {
            if (r < rows.Fixed || c < cols.Fixed || row < 0) return false;
            if (highLight == HighLightEnum.Never || (highLight == HighLightEnum.WithFocus && !ContainsFocus)) return false;
            CellRange sel = Selection;
            if (!sel.Contains(r, c) && !GetMergedRange(r, c).Contains(row, col)) return false;
            if (sel.IsSingleCell && (selectionMode == SelectionModeEnum.Default || selectionMode == SelectionModeEnum.Cell)) return false;
            return true;
        }

        /// <summary>Whether the cell is the cursor cell (or merged with it).</summary>
        public bool IsCellCursor(int r, int c) { return (r == row && c == col) || GetMergedRange(r, c).Contains(row, col); }

        /// <summary>Repaints the cells of a range.</summary>
        public void Invalidate(CellRange rg)
        {
            if (!rg.IsValid || !Redraw) return;
            EnsureLayout();
            Invalidate(RangeRect(rg));
        }

        internal int ColLeft(int c) { EnsureLayout(); return ColX(c); }

        void PaintCellAt(Graphics g, int r, int c, Rectangle rect, CellRange merged)
        {
            CellStyle style = GetCellStyleDisplay(r, c);
            if (IsCellHighlighted(r, c))
            {
                var hs = new CellStyle(null, style.Name, style);
                hs.BackColor = styles.Highlight.BackColor; hs.ForeColor = styles.Highlight.ForeColor;
                style = hs;
            }
            string text = GetDataDisplay(r, c);
            Image image = GetCellImage(r, c);
            if (drawMode == DrawModeEnum.OwnerDraw && OwnerDrawCell != null)
            {
                var e = new OwnerDrawCellEventArgs(this, g, r, c, style, rect, text, image);
                OnOwnerDrawCell(e);
                if (!e.Handled) PaintCell(g, r, c, rect, e.Style ?? style, e.Text, e.Image, DrawCellFlags.All & ~e.drawn);
            }
            else PaintCell(g, r, c, rect, style, text, image, DrawCellFlags.All);
            if (r == row && c == col && cols[c].ComboList == "..." && editor == null)
            {
                var b = new Rectangle(rect.Right - 18, rect.Y + 1, 16, rect.Height - 3);
                ControlPaint.DrawButton(g, b, ButtonState.Normal);
                TextRenderer.DrawText(g, "...", Font, b, SystemColors.ControlText, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            }
            if (r == row && c == col && FocusRect != FocusRectEnum.None && ContainsFocus && editor == null)
            {
                Rectangle f = rect; f.Width -= 2; f.Height -= 2;
                ControlPaint.DrawFocusRectangle(g, f);
            }
        }

        /// <summary>Paints the parts of one cell that flags name.</summary>
        internal void PaintCell(Graphics g, int r, int c, Rectangle rect, CellStyle style, string text, Image image, DrawCellFlags flags)
        {
            if (style == null) style = styles.Normal;
            if ((flags & DrawCellFlags.Background) != 0)
                using (var b = new SolidBrush(style.BackColor)) g.FillRectangle(b, rect);
            if ((flags & DrawCellFlags.Border) != 0) PaintBorder(g, rect, style.EffectiveBorder);
            if ((flags & DrawCellFlags.Content) == 0) return;
            var m = style.Margins;
            Rectangle inner = new Rectangle(rect.X + m.Left, rect.Y + m.Top, rect.Width - m.Left - m.Right - 1, rect.Height - m.Top - m.Bottom - 1);
            if (r >= 0 && r < rows.Count && c == tree.Column && c >= 0)
            {
                Row rw = rows[r];
                int lvl = rw.isNode ? Math.Max(0, rw.level) : NodeDepth(r);
                int indent = lvl * tree.Indent;
                if (rw.isNode)
                {
                    var box = new Rectangle(inner.X + indent + 1, inner.Y + (inner.Height - 9) / 2, 9, 9);
                    using (var p = new Pen(tree.LineColor)) g.DrawRectangle(p, box);
                    g.DrawLine(Pens.Black, box.X + 2, box.Y + 4, box.X + 6, box.Y + 4);
                    if (rw.collapsed) g.DrawLine(Pens.Black, box.X + 4, box.Y + 2, box.X + 4, box.Y + 6);
                }
                indent += tree.Indent;
                inner.X += indent; inner.Width -= indent;
            }
            if (image != null)
            {
                Rectangle ir = ImageRect(inner, image.Size, style.ImageAlign);
                g.DrawImage(image, ir);
                if (style.ImageAlign.ToString().StartsWith("Left")) { int d = ir.Width + style.ImageSpacing; inner.X += d; inner.Width -= d; }
                else if (style.ImageAlign.ToString().StartsWith("Right")) inner.Width -= ir.Width + style.ImageSpacing;
            }
            if (string.IsNullOrEmpty(text) || inner.Width <= 0 || inner.Height <= 0) goto sortGlyph;
            using (var sf = new StringFormat())
            {
                TextAlignEnum ta = style.TextAlign;
                string name = ta.ToString();
                if (name.StartsWith("General"))
                {
                    object v = r >= 0 && r < rows.Count && c >= 0 && c < cols.Count ? GetData(r, c) : null;
                    bool numeric = v != null && !(v is string) && !(v is bool) && (v is IConvertible) && !(v is DateTime);
                    sf.Alignment = numeric ? StringAlignment.Far : StringAlignment.Near;
                }
                else sf.Alignment = name.StartsWith("Left") ? StringAlignment.Near : name.StartsWith("Center") ? StringAlignment.Center : StringAlignment.Far;
                sf.LineAlignment = name.EndsWith("Top") ? StringAlignment.Near : name.EndsWith("Center") ? StringAlignment.Center : StringAlignment.Far;
                if (!style.WordWrap) sf.FormatFlags |= StringFormatFlags.NoWrap;
                sf.Trimming = style.Trimming;
                using (var b = new SolidBrush(style.ForeColor))
                {
                    if (style.TextDirection == TextDirectionEnum.Normal) g.DrawString(text, style.Font, b, inner, sf);
                    else
                    {
                        GraphicsState st = g.Save();
                        g.TranslateTransform(inner.X + inner.Width / 2f, inner.Y + inner.Height / 2f);
                        g.RotateTransform(style.TextDirection == TextDirectionEnum.Up ? -90 : 90);
                        g.DrawString(text, style.Font, b, new RectangleF(-inner.Height / 2f, -inner.Width / 2f, inner.Height, inner.Width), sf);
                        g.Restore(st);
                    }
                }
            }
        sortGlyph:
            if (ShowSort && c == sortCol && r == rows.Fixed - 1 && r >= 0)
            {
                int x = rect.Right - 10, y = rect.Y + rect.Height / 2;
                Point[] tri = (sortOrder & SortFlags.Descending) != 0
                    ? new[] { new Point(x - 4, y - 2), new Point(x + 4, y - 2), new Point(x, y + 2) }
                    : new[] { new Point(x - 4, y + 2), new Point(x + 4, y + 2), new Point(x, y - 2) };
                g.FillPolygon(SystemBrushes.ControlDark, tri);
            }
            if (allowFiltering && r == rows.Fixed - 1 && c >= cols.Fixed && r >= 0)
            {
                var fb = FilterButtonRect(rect);
                g.FillRectangle(FilterOf(c) != null ? Brushes.SteelBlue : SystemBrushes.ControlLight, fb);
                g.DrawRectangle(SystemPens.ControlDark, fb);
            }
        }

        int NodeDepth(int r)
        {
            Node p = ParentNodeOf(r);
            return p == null ? 0 : Math.Max(0, p.Level + 1);
        }

        static Rectangle FilterButtonRect(Rectangle cell) { return new Rectangle(cell.Right - 14, cell.Y + 2, 11, Math.Min(11, cell.Height - 4)); }

        static Rectangle ImageRect(Rectangle r, Size s, ImageAlignEnum align)
        {
            switch (align)
            {
                case ImageAlignEnum.Stretch: case ImageAlignEnum.TileStretch: case ImageAlignEnum.Tile: return r;
                case ImageAlignEnum.Hide: return Rectangle.Empty;
                case ImageAlignEnum.Scale:
                    float k = Math.Min(r.Width / (float)Math.Max(1, s.Width), r.Height / (float)Math.Max(1, s.Height));
                    var sz = new Size((int)(s.Width * k), (int)(s.Height * k));
                    return new Rectangle(r.X + (r.Width - sz.Width) / 2, r.Y + (r.Height - sz.Height) / 2, sz.Width, sz.Height);
            }
            string n = align.ToString();
            int w = Math.Min(s.Width, r.Width), h = Math.Min(s.Height, r.Height);
            int x = n.StartsWith("Left") ? r.X : n.StartsWith("Center") ? r.X + (r.Width - w) / 2 : r.Right - w;
            int y = n.EndsWith("Top") ? r.Y : n.EndsWith("Center") ? r.Y + (r.Height - h) / 2 : r.Bottom - h;
            return new Rectangle(x, y, w, h);
        }

        static void PaintBorder(Graphics g, Rectangle rect, CellBorder border)
        {
            if (border == null || border.Style == BorderStyleEnum.None || border.Width <= 0) return;
            switch (border.Style)
            {
                case BorderStyleEnum.Raised: ControlPaint.DrawBorder3D(g, rect, Border3DStyle.RaisedInner); return;
                case BorderStyleEnum.Inset: ControlPaint.DrawBorder3D(g, rect, Border3DStyle.SunkenInner); return;
                case BorderStyleEnum.Groove: ControlPaint.DrawBorder3D(g, rect, Border3DStyle.Etched); return;
            }
            using (var p = new Pen(border.Color, border.Width))
            {
                if (border.Style == BorderStyleEnum.Dotted) p.DashStyle = DashStyle.Dot;
                int right = rect.Right - 1 - (border.Width - 1) / 2, bottom = rect.Bottom - 1 - (border.Width - 1) / 2;
                bool h = border.Direction != BorderDirEnum.Vertical, v = border.Direction != BorderDirEnum.Horizontal;
                if (h) g.DrawLine(p, rect.X, bottom, rect.Right - 1, bottom);
                if (v) g.DrawLine(p, right, rect.Y, right, rect.Bottom - 1);
                if (border.Style == BorderStyleEnum.Double)
                {
                    if (h) g.DrawLine(p, rect.X, bottom - 2, rect.Right - 1, bottom - 2);
                    if (v) g.DrawLine(p, right - 2, rect.Y, right - 2, rect.Bottom - 1);
                }
            }
        }

        void PaintDropMark(Graphics g)
        {
            if (gesture == Gesture.DragCol)
            {
                int c = DropIndex(PointToClient(MousePosition), true);
                if (c < 0) return;
                int x = c < cols.Count ? ColX(c) : ColX(cols.Count - 1) + ColWidth(cols.Count - 1);
                g.FillRectangle(Brushes.Red, x - 1, DataArea.Y, 3, FixedHeight);
            }
            else
            {
                int r = DropIndex(PointToClient(MousePosition), false);
                if (r < 0) return;
                int y = r < rows.Count ? RowY(r) : RowY(rows.Count - 1) + rowPos[rows.Count] - rowPos[rows.Count - 1];
                g.FillRectangle(Brushes.Red, DataArea.X, y - 1, FixedWidth, 3);
            }
        }

        /// <summary>Index before which a dragged column (or row) would go.</summary>
        int DropIndex(Point p, bool columns)
        {
            int i = columns ? HitCol(p.X) : HitRow(p.Y);
            if (i < 0) return -1;
            int start = columns ? ColX(i) : RowY(i), size = columns ? ColWidth(i) : rowPos[i + 1] - rowPos[i];
            if ((columns ? p.X : p.Y) > start + size / 2) i++;
            return Math.Max(columns ? cols.Fixed : rows.Fixed, i);
        }

        // ---------------- mouse ----------------
        int ColBoundaryAt(Point p)
        {
            for (int c = 0; c < cols.Count; c++)
            {
                if (colPos[c + 1] == colPos[c]) continue;
                int edge = ColX(c) + ColWidth(c);
                if (Math.Abs(p.X - edge) <= 3 && (c < FixedColCount || edge > DataArea.X + FixedWidth)) return c;
            }
            return -1;
        }

        int RowBoundaryAt(Point p)
        {
            int r = HitRow(p.Y);
            if (r < 0) return -1;
            int bottom = RowY(r) + rowPos[r + 1] - rowPos[r];
            if (Math.Abs(p.Y - bottom) <= 3) return r;
            if (r > 0 && Math.Abs(p.Y - RowY(r)) <= 3) { r--; while (r > 0 && rowPos[r + 1] == rowPos[r]) r--; return r; }
            return -1;
        }

        bool CanResizeCols { get { return AllowResizing == AllowResizingEnum.Columns || AllowResizing == AllowResizingEnum.Both; } }
        bool CanResizeRows { get { return AllowResizing == AllowResizingEnum.Rows || AllowResizing == AllowResizingEnum.Both; } }
        bool CanDragCols { get { return AllowDragging == AllowDraggingEnum.Columns || AllowDragging == AllowDraggingEnum.Both; } }
        bool CanDragRows { get { return AllowDragging == AllowDraggingEnum.Rows || AllowDragging == AllowDraggingEnum.Both; } }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (!Focused && CanFocus && editor == null) Focus();
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left) return;
            EnsureLayout();
            downPoint = e.Location;
            int r = HitRow(e.Y), c = HitCol(e.X);
            bool inHeaderRow = r >= 0 && r < rows.Fixed, inHeaderCol = c >= 0 && c < cols.Fixed;
            if (inHeaderRow && CanResizeCols)
            {
                int bc = ColBoundaryAt(e.Location);
                if (bc >= 0 && cols[bc].AllowResizing)
                {
                    var be = new RowColEventArgs(-1, bc);
                    Raise(BeforeResizeColumn, this, be);
                    if (!be.Cancel) { gesture = Gesture.ResizeCol; gestureIndex = bc; gestureStart = e.X; gestureOrigSize = cols[bc].WidthDisplay; return; }
                }
            }
            if (inHeaderCol && CanResizeRows)
            {
                int br = RowBoundaryAt(e.Location);
                if (br >= 0)
                {
                    gesture = Gesture.ResizeRow; gestureIndex = br; gestureStart = e.Y; gestureOrigSize = rows[br].HeightDisplay;
                    return;
                }
            }
            bool canFreeze = AllowFreezing == AllowFreezingEnum.Columns || AllowFreezing == AllowFreezingEnum.Both;
            if (canFreeze && r >= rows.Fixed && Math.Abs(e.X - (DataArea.X + FixedWidth)) <= 3 && cols.Fixed > 0)
            {
                gesture = Gesture.FreezeCol;
                return;
            }
            if (r < 0 || c < 0) return;
            if (inHeaderRow || inHeaderCol)
            {
                gesture = Gesture.Header; gestureIndex = inHeaderRow ? c : r; gestureStart = inHeaderRow ? 0 : 1;
                if (inHeaderRow && allowFiltering && c >= cols.Fixed && FilterButtonRect(GetCellRect(r, c)).Contains(e.Location)) { gesture = Gesture.None; EditFilter(c); }
                return;
            }
            Row rw = rows[r];
            if (rw.isNode && c == tree.Column && e.X < ColX(c) + Math.Max(0, rw.level) * tree.Indent + tree.Indent + 4)
            {
                SetCollapsed(rw, !rw.collapsed);
                return;
            }
            if ((ModifierKeys & Keys.Shift) != 0 && selectionMode != SelectionModeEnum.Cell) Select(row, col, r, c);
            else Select(r, c);
            gesture = Gesture.Select;
            if (cols[c].ComboList == "..." && e.X > ColX(c) + ColWidth(c) - 18)
                Raise(CellButtonClick, this, new RowColEventArgs(r, c));
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            EnsureLayout();
            int r = HitRow(e.Y), c = HitCol(e.X);
            if (r != mouseRow || c != mouseCol)
            {
                if (mouseRow >= 0 && mouseCol >= 0) Raise(MouseLeaveCell, this, new RowColEventArgs(mouseRow, mouseCol));
                mouseRow = r; mouseCol = c;
                if (r >= 0 && c >= 0) Raise(MouseEnterCell, this, new RowColEventArgs(r, c));
                if (ShowCellLabels) ShowCellLabel(r, c);
            }
            switch (gesture)
            {
                case Gesture.ResizeCol:
                    cols[gestureIndex].Width = Math.Max(cols.MinSize, Math.Max(0, gestureOrigSize + e.X - gestureStart));
                    if (cols.MaxSize > 0 && cols[gestureIndex].Width > cols.MaxSize) cols[gestureIndex].Width = cols.MaxSize;
                    return;
                case Gesture.ResizeRow:
                    rows[gestureIndex].Height = Math.Max(rows.MinSize, Math.Max(0, gestureOrigSize + e.Y - gestureStart));
                    return;
                case Gesture.Header:
                    if (Math.Abs(e.X - downPoint.X) + Math.Abs(e.Y - downPoint.Y) > 4)
                    {
                        if (gestureStart == 0 && gestureIndex >= cols.Fixed && CanDragCols && cols[gestureIndex].AllowDragging) gesture = Gesture.DragCol;
                        else if (gestureStart == 1 && gestureIndex >= rows.Fixed && CanDragRows && rows[gestureIndex].AllowDragging) gesture = Gesture.DragRow;
                    }
                    return;
                case Gesture.DragCol: case Gesture.DragRow:
                    Invalidate();
                    return;
                case Gesture.Select:
                    if (e.Button == MouseButtons.Left && r >= rows.Fixed && c >= cols.Fixed && selectionMode != SelectionModeEnum.Cell && (r != rowSel || c != colSel))
                    {
                        Select(row, col, r, c);
                        ShowCell(r, c);
                    }
                    return;
            }
            bool resizeCursor = false;
            if (r >= rows.Fixed && (AllowFreezing == AllowFreezingEnum.Columns || AllowFreezing == AllowFreezingEnum.Both) && cols.Fixed > 0 && Math.Abs(e.X - (DataArea.X + FixedWidth)) <= 3) { Cursor = Cursors.VSplit; resizeCursor = true; }
            if (r >= 0 && r < rows.Fixed && CanResizeCols && ColBoundaryAt(e.Location) >= 0) { Cursor = Cursors.VSplit; resizeCursor = true; }
            else if (c >= 0 && c < cols.Fixed && CanResizeRows && RowBoundaryAt(e.Location) >= 0) { Cursor = Cursors.HSplit; resizeCursor = true; }
            if (!resizeCursor && (Cursor == Cursors.VSplit || Cursor == Cursors.HSplit)) Cursor = Cursors.Default;
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            Gesture g = gesture;
            gesture = Gesture.None;
            switch (g)
            {
                case Gesture.ResizeCol: Raise(AfterResizeColumn, this, new RowColEventArgs(-1, gestureIndex)); break;
                case Gesture.ResizeRow: Raise(AfterResizeRow, this, new RowColEventArgs(gestureIndex, -1)); break;
                case Gesture.FreezeCol:
                    {
                        int c = DropIndex(e.Location, true);
                        if (c < 0) break;
                        cols.Frozen = Math.Max(0, c - cols.Fixed);
                        Raise(AfterFreezeColumn, this, new RowColEventArgs(-1, c - 1));
                        break;
                    }
                case Gesture.DragCol:
                    {
                        int to = DropIndex(e.Location, true);
                        if (to > gestureIndex) to--;
                        if (to >= cols.Fixed && to != gestureIndex)
                        {
                            var be = new DragRowColEventArgs(gestureIndex, to);
                            Raise(BeforeDragColumn, this, be);
                            if (!be.Cancel)
                            {
                                cols.Move(gestureIndex, be.Position);
                                Raise(AfterDragColumn, this, new DragRowColEventArgs(gestureIndex, be.Position));
                            }
                        }
                        Invalidate();
                        break;
                    }
                case Gesture.DragRow:
                    {
                        int to = DropIndex(e.Location, false);
                        if (to > gestureIndex) to--;
                        if (to >= rows.Fixed && to != gestureIndex)
                        {
                            rows.Move(gestureIndex, to);
                            Raise(AfterDragRow, this, new DragRowColEventArgs(gestureIndex, to));
                        }
                        Invalidate();
                        break;
                    }
                case Gesture.Header:
                    if (gestureStart == 0 && gestureIndex >= cols.Fixed && AllowSorting != AllowSortingEnum.None && cols[gestureIndex].AllowSorting && e.Button == MouseButtons.Left)
                        SortByHeader(gestureIndex);
                    else if (gestureStart == 0 && gestureIndex >= cols.Fixed && rows.Count > rows.Fixed) Select(rows.Fixed, gestureIndex, rows.Count - 1, gestureIndex);
                    else if (gestureStart == 1 && gestureIndex >= rows.Fixed && cols.Count > cols.Fixed) Select(gestureIndex, cols.Fixed, gestureIndex, cols.Count - 1);
                    break;
            }
            base.OnMouseUp(e);
        }

        /// <summary>Shows the whole text of a cell too narrow for it.</summary>
        void ShowCellLabel(int r, int c)
        {
            if (cellTip == null) cellTip = new ToolTip();
            cellTip.Hide(this);
            if (r < 0 || c < 0) return;
            string text = GetDataDisplay(r, c);
            Rectangle rect = GetCellRect(r, c);
            if (text.Length == 0) return;
            using (Graphics g = CreateGraphics())
                if (g.MeasureString(text, GetCellStyleDisplay(r, c).Font).Width <= rect.Width - 4) return;
            cellTip.Show(text, this, rect.X, rect.Bottom, 3000);
        }

        void SortByHeader(int c)
        {
            SortFlags order = c == sortCol && (sortOrder & SortFlags.Ascending) != 0 ? SortFlags.Descending : SortFlags.Ascending;
            var be = new SortColEventArgs(c, order);
            OnBeforeSort(be);
            if (be.Cancel) return;
            if (!be.Handled) Sort(be.Order, c);
            sortCol = c; sortOrder = be.Order;
            OnAfterSort(new SortColEventArgs(c, be.Order));
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            if (mouseRow >= 0 && mouseCol >= 0) Raise(MouseLeaveCell, this, new RowColEventArgs(mouseRow, mouseCol));
            mouseRow = mouseCol = -1;
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            Point p = PointToClient(MousePosition);
            int r = HitRow(p.Y), c = HitCol(p.X);
            if (r >= rows.Fixed && c >= cols.Fixed && r == row && c == col) StartEditing(r, c);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            if (!vBar.Visible) return;
            scrollY = Math.Max(0, scrollY - e.Delta / 120 * 3 * rows.DefaultSize);
            layoutDirty = true;
            Invalidate();
        }

        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }

        // ---------------- keyboard ----------------
        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Left: case Keys.Right: case Keys.Up: case Keys.Down: case Keys.Home: case Keys.End: case Keys.PageUp: case Keys.PageDown: return true;
                // Tab is never an input key here, so it always leaves the grid and moves focus to
                // the next control. The ComponentOne grid keeps Tab for moving between cells when
                // its KeyActionTab property asks for that.
                case Keys.Tab: return false;
            }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled || row < 0) return;
            int r = row, c = col, page = Math.Max(1, (DataArea.Height - FixedHeight) / Math.Max(1, rows.DefaultSize));
            switch (e.KeyCode)
            {
                case Keys.Up: r = NextVisibleRow(rowSelOrRow(e) - 1, -1); break;
                case Keys.Down: r = NextVisibleRow(rowSelOrRow(e) + 1, 1); break;
                case Keys.Left: c = NextVisibleCol(colSelOrCol(e) - 1, -1); break;
                case Keys.Right: c = NextVisibleCol(colSelOrCol(e) + 1, 1); break;
                case Keys.PageUp: r = NextVisibleRow(Math.Max(rows.Fixed, rowSelOrRow(e) - page), 1); break;
                case Keys.PageDown: r = NextVisibleRow(Math.Min(rows.Count - 1, rowSelOrRow(e) + page), -1); break;
                case Keys.Home: c = NextVisibleCol(cols.Fixed, 1); if (e.Control) r = NextVisibleRow(rows.Fixed, 1); break;
                case Keys.End: c = NextVisibleCol(cols.Count - 1, -1); if (e.Control) r = NextVisibleRow(rows.Count - 1, -1); break;
                // Enter always moves the cursor down one visible row in this stub. The
                // ComponentOne grid chooses what Enter does through its KeyActionEnter property,
                // for example moving across or doing nothing.
                case Keys.Enter: r = NextVisibleRow(row + 1, 1); break;
                case Keys.F2: StartEditing(row, col); e.Handled = true; return;
                case Keys.C: case Keys.Insert:
                    if (e.Control && AutoClipboard && ClipboardCopyMode != ClipboardCopyModeEnum.None) { CopySelection(); e.Handled = true; }
                    return;
                case Keys.V:
                    if (e.Control && AutoClipboard && AllowEditing && Clipboard.ContainsText()) { var s = Selection; s.Clip = Clipboard.GetText(); e.Handled = true; }
                    return;
                case Keys.Delete:
                    if (AllowDelete && rows.Count > rows.Fixed)
                    {
                        CellRange s = Selection;
                        for (int i = s.BottomRow; i >= Math.Max(rows.Fixed, s.TopRow); i--)
                        {
                            if (boundList != null && !boundList.IsReadOnly && !boundList.IsFixedSize && i - rows.Fixed < boundList.Count) boundList.RemoveAt(i - rows.Fixed);
                            else if (i < rows.Count) rows.Remove(i);
                        }
                        e.Handled = true;
                    }
                    else if (AutoClipboard && AllowEditing) { Clear(ClearFlags.Content, Selection); e.Handled = true; }
                    return;
                default: return;
            }
            e.Handled = true;
            if (r < 0) r = rowSelOrRow(e);
            if (c < 0) c = colSelOrCol(e);
            if (e.Shift && selectionMode != SelectionModeEnum.Cell) { Select(row, col, r, c); ShowCell(r, c); }
            else { Select(r, c); ShowCell(r, c); }
        }

        int rowSelOrRow(KeyEventArgs e) { return e.Shift ? rowSel : row; }
        int colSelOrCol(KeyEventArgs e) { return e.Shift ? colSel : col; }

        int NextVisibleRow(int r, int step)
        {
            for (; r >= rows.Fixed && r < rows.Count; r += step) if (rows[r].Visible) return r;
            return -1;
        }

        int NextVisibleCol(int c, int step)
        {
            for (; c >= cols.Fixed && c < cols.Count; c += step) if (cols[c].Visible) return c;
            return -1;
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || editor != null || row < rows.Fixed || col < cols.Fixed || char.IsControl(e.KeyChar)) return;
            if (AutoSearch != AutoSearchEnum.None && !(AllowEditing && cols[col].AllowEditing))
            {
                searchText = (DateTime.Now - searchTime).TotalSeconds < 1 ? searchText + e.KeyChar : e.KeyChar.ToString();
                searchTime = DateTime.Now;
                int from = AutoSearch == AutoSearchEnum.FromCursor ? row : rows.Fixed;
                for (int i = 0; i < rows.Count - rows.Fixed; i++)
                {
                    int r = rows.Fixed + (from - rows.Fixed + i) % (rows.Count - rows.Fixed);
                    if (rows[r].Visible && GetDataDisplay(r, col).StartsWith(searchText, StringComparison.CurrentCultureIgnoreCase)) { Select(r, col); ShowCell(r, col); break; }
                }
                e.Handled = true;
                return;
            }
            if (StartEditing(row, col) && editor is TextBox)
            {
                editor.Text = e.KeyChar.ToString();
                ((TextBox)editor).SelectionStart = 1;
                e.Handled = true;
            }
        }

        void CopySelection()
        {
            CellRange s = Selection;
            var sb = new System.Text.StringBuilder();
            bool hidden = ClipboardCopyMode == ClipboardCopyModeEnum.ExcludeHidden;
            int top = s.TopRow, left = s.LeftCol;
            if (ClipboardCopyMode == ClipboardCopyModeEnum.DataAndColumnHeaders || ClipboardCopyMode == ClipboardCopyModeEnum.DataAndAllHeaders) top = 0;
            if (ClipboardCopyMode == ClipboardCopyModeEnum.DataAndRowHeaders || ClipboardCopyMode == ClipboardCopyModeEnum.DataAndAllHeaders) left = 0;
            for (int r = top; r <= s.BottomRow; r++)
            {
                if (r >= rows.Fixed && r < s.TopRow) continue;
                if (hidden && !rows[r].Visible) continue;
                bool first = true;
                for (int c = left; c <= s.RightCol; c++)
                {
                    if (c >= cols.Fixed && c < s.LeftCol) continue;
                    if (hidden && !cols[c].Visible) continue;
                    if (!first) sb.Append('\t');
                    sb.Append(GetDataDisplay(r, c));
                    first = false;
                }
                sb.Append("\r\n");
            }
            if (sb.Length > 0) Clipboard.SetText(sb.ToString());
        }
    }
}
