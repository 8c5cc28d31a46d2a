using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;

namespace GarroTix.MiniGraph
{
    /// <summary>
    /// The mini graphs of one results grid: renderers by cell, drawn in the grid's owner-drawn
    /// cells below the fixed rows.
    /// </summary>
    public class MiniGraphEngine : MiniGraphBase
    {
        public MiniGraphEngine(C1FlexGrid grid)
        {
            this.grid = grid;
            grid.OwnerDrawCell += grid_OwnerDrawCell;
        }

        public IList<IGraphRenderer> Renderers
        {
            get { return renderers.AllRenderers; }
        }

        /// <summary>
        /// The renderer of a cell, found by the name of its column.
        /// </summary>
        public IGraphRenderer this[int row, int col]
        {
            get { return renderers[row, grid.Cols[col].Name]; }
            set { renderers[row, grid.Cols[col].Name] = value; }
        }

        public IGraphRenderer GetRenderer(int row, int col)
        {
            return this[row, col];
        }

        public void Clear()
        {
            renderers = new RendererTable();
        }

        /// <summary>
        /// A new renderer for the configuration's kind: numbers, data bars or a chart.
        /// </summary>
        public IGraphRenderer CreateRenderer(IMiniGraphConfiguration configuration)
        {
            switch (configuration.MiniGraphType)
            {
                case MiniGraphType.None:
                case MiniGraphType.NA:
                case MiniGraphType.Numeric:
                case MiniGraphType.GRAPH_NUMERIC:
                    return new NumericRenderer(configuration);
                case MiniGraphType.DataBar:
                case MiniGraphType.DATA_BAR:
                case MiniGraphType.GRAPH_DATABAR:
                    return new DataBarGraphRenderer(configuration);
                default:
                    C1GraphRenderer r = new C1GraphRenderer();
                    r.Configuration = configuration;
                    return r;
            }
        }

        /// <summary>
        /// Shows the cell's graph enlarged in a dialog; renderers without a control show nothing.
        /// </summary>
        public void Zoom(int row, int col)
        {
            IGraphRenderer r = GetRenderer(row, col);
            if (r == null) return;
            Control c = r.GetGraphControl(new Rectangle(0, 0, 600, 400));
            if (c == null) return;
            using (Form f = new Form())
            {
                f.ClientSize = new Size(600, 400);
                c.Dock = DockStyle.Fill;
                f.Controls.Add(c);
                f.ShowDialog(grid.FindForm());
                f.Controls.Remove(c);
            }
        }

        private void grid_OwnerDrawCell(object sender, OwnerDrawCellEventArgs e)
        {
            if (e.Row < grid.Rows.Fixed) return;
            IGraphRenderer r = GetRenderer(e.Row, e.Col);
            if (r == null) return;
            MiniGraphRendererBase b = r as MiniGraphRendererBase;
            if (b == null || b.DrawCellBackground) e.DrawCell(DrawCellFlags.Background);
            r.Render(e.Graphics, e.Bounds);
            // Numbers are not drawn by their renderer: it leaves the merged value as text.
            string text = r.Configuration.GetValue<string>("formated_value");
            if (!string.IsNullOrEmpty(text))
            {
                e.Text = text;
                e.DrawCell(DrawCellFlags.Content);
            }
            e.Handled = true;
        }
    }
}
