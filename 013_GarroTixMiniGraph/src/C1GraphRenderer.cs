using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Chart;

namespace GarroTix.MiniGraph
{
    /// <summary>
    /// Renderer that draws the configuration's values with a chart laid out by the saved graph
    /// (the chart's own text form, see LoadGraphFromString). It draws the bar, line, area and
    /// data bar kinds itself.
    /// </summary>
    public class C1GraphRenderer : MiniGraphRendererBase, IGraphRenderer
    {
        internal C1Chart c1Chart = new C1Chart();
        internal ChartData chartData;

        public C1GraphRenderer()
        {
            chartData = c1Chart.ChartGroups[0].ChartData;
        }

        public override void LoadGraphFromString(string cfg)
        {
            base.LoadGraphFromString(cfg);
            c1Chart.LoadChartFromString(cfg);
            // The saved graph holds the layout only; the kind picked for the measure gives the
            // chart type (the line kinds keep the chart's own XY plot). A data bar is one bar beside
            // its label.
            switch (configuration.MiniGraphType)
            {
                case MiniGraphType.Bar:
                case MiniGraphType.GRAPH_BAR:
                case MiniGraphType.DataBar:
                case MiniGraphType.DATA_BAR:
                case MiniGraphType.GRAPH_DATABAR:
                    c1Chart.ChartGroups[0].ChartType = Chart2DTypeEnum.Bar;
                    break;
                case MiniGraphType.Area:
                case MiniGraphType.GRAPH_AREA:
                    c1Chart.ChartGroups[0].ChartType = Chart2DTypeEnum.Area;
                    break;
            }
        }

        /// <summary>
        /// Sizes the chart to the cell and puts one series per row of ValuesY into the first
        /// group; with min_max_y the Y axis runs from min_value to max_value, so the cells of a
        /// column share one scale. Data bars always share it (Min / max Y is locked on for them).
        /// </summary>
        internal virtual void PrepareGraph(Rectangle cellBounds)
        {
            c1Chart.Size = cellBounds.Size;
            chartData.PointStylesList.Clear();
            chartData.SeriesList.Clear();
            double[,] values = configuration.ValuesY;
            if (values != null)
            {
                for (int i = 0; i < values.GetLength(0); i++)
                {
                    double[] row = new double[values.GetLength(1)];
                    for (int j = 0; j < row.Length; j++) row[j] = values[i, j];
                    chartData.SeriesList.AddNewSeries().Y.CopyDataIn(row);
                }
            }
            if (configuration.GetValue<bool>("min_max_y") || this is DataBarGraphRenderer)
            {
                c1Chart.ChartArea.AxisY.Min = configuration.GetValue<double>("min_value");
                c1Chart.ChartArea.AxisY.Max = configuration.GetValue<double>("max_value");
            }
        }

        public virtual void Render(Graphics g, Rectangle cellBounds)
        {
            PrepareGraph(cellBounds);
            if (bufferedImage != null) bufferedImage.Dispose();
            bufferedImage = new Bitmap(cellBounds.Width < 1 ? 1 : cellBounds.Width, cellBounds.Height < 1 ? 1 : cellBounds.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
            using (Graphics bufGraph = Graphics.FromImage(bufferedImage))
            {
                c1Chart.Draw(bufGraph, new Rectangle(0, 0, bufferedImage.Width, bufferedImage.Height));
            }
            g.DrawImage(bufferedImage, cellBounds.X, cellBounds.Y);
        }

        public Control GetGraphControl(Rectangle cellBounds)
        {
            PrepareGraph(cellBounds);
            return c1Chart;
        }
    }
}
