// Stand-in for the ComponentOne grid: cell ranges, the merged range list and the event arguments.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    /// <summary>A block of cells of one grid, from (r1, c1) to (r2, c2) in either order.</summary>
    public struct CellRange
    {
        public int r1, c1, r2, c2;
        internal C1FlexGridBase grid;

        internal CellRange(C1FlexGridBase grid, int r1, int c1, int r2, int c2)
        {
            this.grid = grid; this.r1 = r1; this.c1 = c1; this.r2 = r2; this.c2 = c2;
        }

        public int TopRow { get { return Math.Min(r1, r2); } set { if (r1 <= r2) r1 = value; else r2 = value; } }
        public int BottomRow { get { return Math.Max(r1, r2); } set { if (r1 <= r2) r2 = value; else r1 = value; } }
        public int LeftCol { get { return Math.Min(c1, c2); } set { if (c1 <= c2) c1 = value; else c2 = value; } }
        public int RightCol { get { return Math.Max(c1, c2); } set { if (c1 <= c2) c2 = value; else c1 = value; } }

        public bool IsSingleCell { get { return r1 == r2 && c1 == c2; } }

        public bool IsValid
        {
            get
            {
                return grid != null && TopRow >= 0 && LeftCol >= 0 && BottomRow < grid.Rows.Count && RightCol < grid.Cols.Count;
            }
        }

        public bool Contains(int row, int col) { return row >= TopRow && row <= BottomRow && col >= LeftCol && col <= RightCol; }

        internal void Normalize() { int t = TopRow, b = BottomRow, l = LeftCol, r = RightCol; r1 = t; r2 = b; c1 = l; c2 = r; }

        IEnumerable<Point> Cells()
        {
            if (!IsValid) yield break;
            for (int r = TopRow; r <= BottomRow; r++)
                for (int c = LeftCol; c <= RightCol; c++) yield return new Point(c, r);
        }

        /// <summary>The value of the top-left cell; setting it sets every cell.</summary>
        public object Data
        {
            get { return IsValid ? grid.GetData(TopRow, LeftCol) : null; }
            set { C1FlexGridBase g = grid; foreach (Point p in Cells()) g.SetData(p.Y, p.X, value); }
        }

        public string DataDisplay { get { return IsValid ? grid.GetDataDisplay(TopRow, LeftCol) : ""; } }

        public Image Image
        {
            get { return IsValid ? grid.GetCellImage(TopRow, LeftCol) : null; }
            set { C1FlexGridBase g = grid; foreach (Point p in Cells()) g.SetCellImage(p.Y, p.X, value); }
        }

        /// <summary>The style of the top-left cell; setting it sets every cell.</summary>
        public CellStyle Style
        {
            get { return IsValid ? grid.GetCellStyle(TopRow, LeftCol) : null; }
            set { C1FlexGridBase g = grid; foreach (Point p in Cells()) g.SetCellStyle(p.Y, p.X, value); }
        }

        /// <summary>A style of the range's own, made and set on its cells when they share none.</summary>
        public CellStyle StyleNew
        {
            get
            {
                CellStyle s = Style;
                bool shared = s != null;
                if (shared) foreach (Point p in Cells()) if (grid.GetCellStyle(p.Y, p.X) != s) { shared = false; break; }
                if (shared && s.Name.StartsWith("_Range_")) return s;
                CellStyle n = grid.Styles.Add("_Range_" + Guid.NewGuid().ToString("N"), s ?? grid.GetCellStyleDisplay(TopRow, LeftCol));
                Style = n;
                return n;
            }
        }

        public CellStyle StyleDisplay { get { return IsValid ? grid.GetCellStyleDisplay(TopRow, LeftCol) : null; } }

        /// <summary>The cells' text, tab between columns and new line between rows.</summary>
        public string Clip
        {
            get
            {
                var sb = new StringBuilder();
                for (int r = TopRow; r <= BottomRow; r++)
                {
                    if (r > TopRow) sb.Append("\r\n");
                    for (int c = LeftCol; c <= RightCol; c++)
                    {
                        if (c > LeftCol) sb.Append('\t');
                        sb.Append(grid.GetDataDisplay(r, c));
                    }
                }
                return sb.ToString();
            }
            set
            {
                string[] lines = (value ?? "").Replace("\r\n", "\n").Split('\n');
                for (int i = 0; i < lines.Length && TopRow + i < grid.Rows.Count; i++)
                {
                    string[] parts = lines[i].Split('\t');
                    for (int j = 0; j < parts.Length && LeftCol + j < grid.Cols.Count; j++) grid.SetData(TopRow + i, LeftCol + j, parts[j]);
                }
            }
        }

        public override string ToString() { return string.Format("({0},{1})-({2},{3})", r1, c1, r2, c2); }
    }

    /// <summary>The ranges that a grid with AllowMerging Custom shows merged.</summary>
    public class CellRangeCollection : IEnumerable
    {
        readonly List<CellRange> list = new List<CellRange>();
        readonly C1FlexGridBase grid;
        internal CellRangeCollection(C1FlexGridBase grid) { this.grid = grid; }

        public int Count { get { return list.Count; } }
        public CellRange this[int index] { get { return list[index]; } }

        public int Add(CellRange rg)
        {
            rg.Normalize();
            list.Add(rg);
            grid.Invalidate();
            return list.Count - 1;
        }

        /// <summary>Adds the range; with removeOverlapping, ranges that share a cell with it go first.</summary>
        public int Add(CellRange rg, bool removeOverlapping)
        {
            if (removeOverlapping)
            {
                rg.Normalize();
                list.RemoveAll(x => x.TopRow <= rg.BottomRow && x.BottomRow >= rg.TopRow && x.LeftCol <= rg.RightCol && x.RightCol >= rg.LeftCol);
            }
            return Add(rg);
        }

        internal int Add(int r1, int c1, int r2, int c2) { return Add(grid.GetCellRange(r1, c1, r2, c2)); }

        public void Remove(CellRange rg) { list.RemoveAll(x => x.TopRow == rg.TopRow && x.LeftCol == rg.LeftCol && x.BottomRow == rg.BottomRow && x.RightCol == rg.RightCol); grid.Invalidate(); }
        public void Clear() { list.Clear(); grid.Invalidate(); }
        public bool Contains(CellRange rg) { return list.Exists(x => x.TopRow == rg.TopRow && x.LeftCol == rg.LeftCol && x.BottomRow == rg.BottomRow && x.RightCol == rg.RightCol); }

        internal int IndexOf(int row, int col)
        {
            for (int i = 0; i < list.Count; i++) if (list[i].Contains(row, col)) return i;
            return -1;
        }

        internal void Shift(bool rows, int at, int delta)
        {
            for (int i = list.Count - 1; i >= 0; i--)
            {
                CellRange rg = list[i];
                if (rows) { if (rg.r1 >= at) rg.r1 += delta; if (rg.r2 >= at) rg.r2 += delta; if (rg.r2 < rg.r1) { list.RemoveAt(i); continue; } }
                else { if (rg.c1 >= at) rg.c1 += delta; if (rg.c2 >= at) rg.c2 += delta; if (rg.c2 < rg.c1) { list.RemoveAt(i); continue; } }
                list[i] = rg;
            }
        }

        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class RowColEventArgs : EventArgs
    {
        public RowColEventArgs(int row, int col) { Row = row; Col = col; }
        public int Row { get; private set; }
        public int Col { get; private set; }
        public bool Cancel { get; set; }
    }

    public class ValidateEditEventArgs : RowColEventArgs
    {
        public ValidateEditEventArgs(int row, int col) : base(row, col) { }
    }

    public class DragRowColEventArgs : EventArgs
    {
        public DragRowColEventArgs(int rowCol, int position) { Col = rowCol; Row = rowCol; Position = position; }
        public int Row { get; private set; }
        public int Col { get; private set; }
        /// <summary>Where the dragged row or column goes.</summary>
        public int Position { get; set; }
        public bool Cancel { get; set; }
    }

    public class SortColEventArgs : EventArgs
    {
        public SortColEventArgs(int col, SortFlags order) { Col = col; Order = order; }
        public int Col { get; private set; }
        public SortFlags Order { get; set; }
        public bool Handled { get; set; }
        public bool Cancel { get; set; }
    }

    public class RangeEventArgs : EventArgs
    {
        public RangeEventArgs(CellRange oldRange, CellRange newRange) { OldRange = oldRange; NewRange = newRange; }
        public CellRange OldRange { get; private set; }
        public CellRange NewRange { get; private set; }
        public bool Cancel { get; set; }
    }

    public class KeyEditEventArgs : KeyEventArgs
    {
        public KeyEditEventArgs(int row, int col, Keys keyData) : base(keyData) { Row = row; Col = col; }
        public int Row { get; private set; }
        public int Col { get; private set; }
    }

    public class KeyPressEditEventArgs : KeyPressEventArgs
    {
        public KeyPressEditEventArgs(int row, int col, char keyChar) : base(keyChar) { Row = row; Col = col; }
        public int Row { get; private set; }
        public int Col { get; private set; }
    }

    /// <summary>One cell to paint; the handler may change Style, Text or Image, draw parts itself and set Handled.</summary>
    public class OwnerDrawCellEventArgs : EventArgs
    {
        readonly C1FlexGridBase grid;
        internal DrawCellFlags drawn;

        internal OwnerDrawCellEventArgs(C1FlexGridBase grid, Graphics g, int row, int col, CellStyle style, Rectangle bounds, string text, Image image)
        {
            this.grid = grid; Graphics = g; Row = row; Col = col; Style = style; Bounds = bounds; Text = text; Image = image;
        }

        public Graphics Graphics { get; private set; }
        public int Row { get; private set; }
        public int Col { get; private set; }
        public Rectangle Bounds { get; private set; }
        public CellStyle Style { get; set; }
        public string Text { get; set; }
        public Image Image { get; set; }
        public bool Handled { get; set; }

        public void DrawCell() { DrawCell(DrawCellFlags.All); }

        public void DrawCell(DrawCellFlags flags)
        {
            grid.PaintCell(Graphics, Row, Col, Bounds, Style, Text, Image, flags);
            drawn |= flags;
        }
    }

    public delegate void RowColEventHandler(object sender, RowColEventArgs e);
    public delegate void ValidateEditEventHandler(object sender, ValidateEditEventArgs e);
    public delegate void DragRowColEventHandler(object sender, DragRowColEventArgs e);
    public delegate void SortColEventHandler(object sender, SortColEventArgs e);
    public delegate void RangeEventHandler(object sender, RangeEventArgs e);
    public delegate void KeyEditEventHandler(object sender, KeyEditEventArgs e);
    public delegate void KeyPressEditEventHandler(object sender, KeyPressEditEventArgs e);
    public delegate void OwnerDrawCellEventHandler(object sender, OwnerDrawCellEventArgs e);
}
