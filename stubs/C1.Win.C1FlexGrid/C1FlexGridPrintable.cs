// Stand-in for the ComponentOne grid: the printable grid and its print settings.
using System;
using System.Drawing;
using System.IO;

namespace C1.Win.C1FlexGrid
{
    /// <summary>A grid that a print document renders; made empty or as a copy of another grid.</summary>
    public class C1FlexGridPrintable : C1FlexGrid
    {
        readonly GridPrintInfo printInfo = new GridPrintInfo();

        public C1FlexGridPrintable() { }

        /// <summary>Copies the grid's styles, layout, values, cell styles, images and merged ranges.</summary>
        public C1FlexGridPrintable(C1FlexGridBase source)
        {
            using (var ms = new MemoryStream())
            {
                source.WriteXml(ms);
                ms.Position = 0;
                ReadXml(ms);
            }
            Font = source.Font;
            AllowMerging = source.AllowMerging;
            SubtotalPosition = source.SubtotalPosition;
            Tree.Column = source.Tree.Column;
            Rows.DefaultSize = source.Rows.DefaultSize;
            Cols.DefaultSize = source.Cols.DefaultSize;
            Rows.Frozen = source.Rows.Frozen;
            Cols.Frozen = source.Cols.Frozen;
            foreach (CellRange rg in source.MergedRanges) MergedRanges.Add(rg.r1, rg.c1, rg.r2, rg.c2);
            for (int r = 0; r < source.Rows.Count; r++)
            {
                Row from = source.Rows[r], to = Rows[r];
                to.isNode = from.isNode; to.isSubtotal = from.isSubtotal; to.level = from.level; to.collapsed = from.collapsed;
                to.AllowMerging = from.AllowMerging; to.UserData = from.UserData;
                if (from.Style != null) to.Style = Styles[from.Style.Name];
                for (int c = 0; c < source.Cols.Count && c < from.cells.Count; c++)
                {
                    GridCellData cell = from.cells[c];
                    if (cell == null) continue;
                    GridCellData copy = to.GetCell(c, true);
                    copy.Image = cell.Image; copy.UserData = cell.UserData;
                    if (cell.Data is Image) copy.Data = cell.Data;
                    if (cell.Style != null) copy.Style = Styles[cell.Style.Name];
                }
            }
            for (int c = 0; c < source.Cols.Count; c++)
            {
                Column from = source.Cols[c], to = Cols[c];
                to.AllowMerging = from.AllowMerging; to.DataType = from.DataType; to.UserData = from.UserData;
                if (from.Style != null) to.Style = Styles[from.Style.Name];
            }
        }

        public GridPrintInfo PrintInfo { get { return printInfo; } }

        /// <summary>Paints the whole grid (all rows and columns) at its full size.</summary>
        public Bitmap RenderImage()
        {
            Size size = new Size(Math.Max(1, Cols.Position(Cols.Count)), Math.Max(1, Rows.Position(Rows.Count)));
            var old = new { Size, ScrollBars, BorderStyle };
            ScrollBars = System.Windows.Forms.ScrollBars.None;
            BorderStyle = Util.BaseControls.BorderStyleEnum.None;
            Size = size;
            var bmp = new Bitmap(size.Width, size.Height);
            DrawToBitmap(bmp, new Rectangle(Point.Empty, size));
            Size = old.Size; ScrollBars = old.ScrollBars; BorderStyle = old.BorderStyle;
            return bmp;
        }
    }

    /// <summary>How a printable grid is laid on pages.</summary>
    public class GridPrintInfo
    {
        public bool RepeatFixedCols { get; set; } = true;
        public bool RepeatFixedRows { get; set; } = true;
        public bool ShowProgressForm { get; set; }
        public FillEmptyEnum FillAreaWidth { get; set; }
        public WrapTextEnum WrapText { get; set; }
        public PageBreaksEnum PageBreak { get; set; }
    }
}
