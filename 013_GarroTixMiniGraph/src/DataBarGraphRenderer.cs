/*
 * Draws a cell-sized data bar: a text label in a left column and, to its right, the bar chart
 * drawn by the C1GraphRenderer base class, combined into one bitmap. PrepareGraph runs after the
 * base preparation and colours points of the first series that fall outside configured thresholds.
 * Render picks the label text and a sample width string from configuration keys, measures the
 * sample to size the label column, and lets base.Render draw into the remaining width. It then
 * builds the composite, keeps it as bufferedImage and draws it at the cell position.
 */
using GarroTix.Orion;
using C1.Win.C1FlexGrid;
using C1.Win.C1Chart;
using System.Drawing;
using System.Windows.Forms;

namespace GarroTix.MiniGraph
{
    /// <summary>
    /// Grafički prikaz - trake poput DataBar u Excelu
    /// </summary>
    public class DataBarGraphRenderer : C1GraphRenderer
    {
        public DataBarGraphRenderer()
            : base()
        {
            // Caches the ChartData of the first chart group of the chart set up by the base
            // constructor; PrepareGraph adds point styles to it.
            this.chartData = c1Chart.ChartGroups[0].ChartData;
        }

        /// <summary>
        /// Chains to the parameterless constructor first, so chartData is set before the
        /// configuration is assigned.
        /// </summary>
        public DataBarGraphRenderer(IMiniGraphConfiguration configuration) : this()
        {
            this.Configuration = configuration;
        }

        /// <summary>
        /// Pozivaju se stilovi
        /// </summary>
        internal override void PrepareGraph(Rectangle cellBounds)
        {
            base.PrepareGraph(cellBounds);

            // Exception colouring applies only when both flags are set; a missing key reads as
            // false through GetValue, which leaves every bar in its default style.
            if (configuration.GetValue<bool>("exception_defined") && configuration.GetValue<bool>("exception_use"))
            {
                Color minC = configuration.GetValue<Color>("exception_min_color");
                double minV = configuration.GetValue<double>("exception_min_value");

                Color maxC = configuration.GetValue<Color>("exception_max_color");
                double maxV = configuration.GetValue<double>("exception_max_value");

                PointStyle ps;
                // i starts at -1 and is incremented before any test, so it equals the zero-based
                // index of the current point.
                int i = -1;
                foreach (PointF p in c1Chart.ChartGroups[0].ChartData[0].PointData)
                {
                    i++;
                    // Points strictly above the max threshold get the max colour, points at or
                    // below the min threshold get the min colour, and anything in between gets no
                    // style. With min 10 and max 90, values 95, 10 and 50 become max colour, min
                    // colour and unstyled.
                    if (p.Y > maxV)
                    {
                        // Each styled point gets its own point style, selected by series 0 and its
                        // point index.
                        ps = chartData.PointStylesList.AddNewPointStyle();
                        ps.FillStyle.Color1 = maxC;
                        ps.Selection = PointStyleSelectionEnum.SeriesPointIndex;
                        ps.SeriesIndex = 0;
                        ps.PointIndex = i;
                    }
                    else if (p.Y <= minV)
                    {
                        ps = chartData.PointStylesList.AddNewPointStyle();
                        ps.FillStyle.Color1 = minC;
                        ps.Selection = PointStyleSelectionEnum.SeriesPointIndex;
                        ps.SeriesIndex = 0;
                        ps.PointIndex = i;
                    }
                }
            }
        }

        private string SubType
        {
            get  
            {
                // Selects the label mode in Render: "data_bar_percent" gives a percentage label,
                // and any other value, including a missing key read as null, uses the numeric
                // branch.
                return configuration.GetValue<string>("cp_graph_type");
            }
        }

        public override void Render(Graphics g, Rectangle cellBounds)
        {
            Rectangle rcBounds = cellBounds;
            // The composite is built off-screen in a bitmap the size of the cell, and it replaces
            // bufferedImage at the end.
            Bitmap image = new Bitmap(rcBounds.Width, rcBounds.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
            Graphics bufGraph = Graphics.FromImage(image);

            // prvo saznaj koliki je cijeli element
            double total_sum = configuration.GetValue<double>("total_sum");

            string format = configuration.GetValue<string>("number_format");

            string MQ_Format = configuration.GetValue<string>("Query_Measure_Format_To_Use");

            // fiksna širina zadaje se na znak 0 u čitavom formatu
            string widthString; // koristi se u VS-u
            string label = string.Empty; // koristi se u PDF i Excelu
            string label2 = string.Empty; // za opciju DATA bar sa postotkom

            switch (SubType)
            {
                case "data_bar_percent":
                    // Share of the cell value in the total, where a zero total gives 0 instead of
                    // dividing. For a value of 25 and a total of 200 the label is "12.50%", with
                    // separators following the current culture.
                    double val = (total_sum == 0.0) ? 0.0 : (configuration.ValuesY[0, 0] / total_sum);
                    label = val.ToString("#,#0.00%");
                    // Fixed sample text used only to measure the label column width; it is never
                    // shown.
                    widthString = "000,00%";
                    break;

                default:

                    // Both limits are scaled down by 1.1 and then used only to choose the unit of
                    // the label. With max -20 and min -50 the scaled values are about -18.2 and
                    // -45.5, so max_value becomes about 45.5.
                    double max_value = configuration.GetValue<double>("max_value") / 1.1; // 10% prostora ostavljamo za podatke
                    double min_value = configuration.GetValue<double>("min_value") / 1.1; // 10% prostora ostavljamo 

                    double reserve = configuration.GetValue<double>("renderer_min_reserve");

                    if (max_value < 0.0 && min_value < 0.0)
                    {
                        max_value = min_value * -1.0;
                    }
                    else if (max_value >= 0.0 && min_value < 0.0)
                    {
                        // When the range crosses zero the larger magnitude wins: max 30 and min
                        // -80 give a max_value of about 72.7.
                        if (max_value < min_value * -1.0) max_value = min_value * -1.0;
                    }

                    // The width sample is the unscaled maximum in the same format as the plain
                    // label, so the label column fits the widest expected value.
                    widthString = configuration.GetValue<double>("max_value").ToString(format);

                    if (configuration.GetValue<bool>("use_databar_numeric_nkm"))
                    {
                        // Units follow the scaled maximum. A configured max of 5500 scales to
                        // 5000, so a value of 12345.6 takes the K format, where one trailing comma
                        // divides by 1000, giving "12.35 K". The M format divides by a million
                        // with two commas, and other scaled maxima, such as zero, fall back to
                        // MQ_Format.
                        if (max_value > 0.0 && max_value < 1000)
                        {
                            label = configuration.ValuesY[0, 0].ToString(format);
                        }
                        else if (max_value > 1000 && max_value < 1000000)
                        {
                            label = configuration.ValuesY[0, 0].ToString("#,#0,.00 K");
                        }
                        else if (max_value >= 1000000)
                        {
                            label = configuration.ValuesY[0, 0].ToString("#,#0,,.00 M");
                        }
                        else
                        {
                            label = configuration.ValuesY[0, 0].ToString(MQ_Format);
                        }
                    }
                    else if (configuration.GetValue<bool>("use_databar_numeric_nkm_nodecimal"))
                    {
                        // Same unit selection without decimals: 12345.6 with "#,#0, K" gives "12
                        // K".
                        if (max_value > 0.0 && max_value < 1000)
                        {
                            label = configuration.ValuesY[0, 0].ToString(format);
                        }
                        else if (max_value > 1000 && max_value < 1000000)
                        {
                            label = configuration.ValuesY[0, 0].ToString("#,#0, K");
                        }
                        else if (max_value >= 1000000)
                        {
                            label = configuration.ValuesY[0, 0].ToString("#,#0,, M");
                        }
                        else
                        {
                            label = configuration.ValuesY[0, 0].ToString(MQ_Format);
                        }
                    }

                    else
                    {
                        // Here both the label and the width sample use MQ_Format, each with two
                        // trailing spaces, and the width sample set above is overwritten.
                        label = configuration.ValuesY[0, 0].ToString(MQ_Format) + "  "; // razmaci na kraju zbog stringa 1.229.003
                        widthString = configuration.GetValue<double>("max_value").ToString(MQ_Format) + "  ";
                    }

                    if (Configuration.GetValue<bool>("data_bar_value_and_percent"))
                    {
                        // Appends the percentage share to the value label; the width sample gets a
                        // fixed percentage placeholder so the wider label still fits.
                        label2 = ((total_sum == 0.0 ? 0.0 : configuration.ValuesY[0, 0] / total_sum)).ToString("#,#0.00%");
                        label = label + " (" + label2 + ")";
                        widthString = widthString + "(1.000.00%)  ";
                    }

                    break;
            }

            // podesava se font i postavljaju fiksne veličine
            Font font = c1Chart.Font;
            Brush brush = System.Drawing.Brushes.Black;

            // When cell_style is present it supplies the font, if one is set, and the text colour;
            // otherwise the chart font and black are used.
            CellStyle cs = configuration.GetValue<CellStyle>("cell_style");
            if (cs != null)
            {
                if (cs.Font != null) font = cs.Font;
                brush = new SolidBrush(cs.ForeColor);
            }

            SizeF labelSize = g.MeasureString(widthString, font);
            // The label column is the measured sample width plus 10 pixels of padding, and the
            // chart gets the rest of the cell width.
            int dataBarWidth = (int)labelSize.Width + 10;

            // string format koji sluzi za poravnavanje desno i vertikalno u sredinu
            StringFormat rightFormat = new StringFormat();
            rightFormat.Alignment = StringAlignment.Far;
            rightFormat.LineAlignment = StringAlignment.Center;

            // The chart gets the cell bounds shifted right by the label column, so base.Render
            // draws only the bar area.
            rcBounds = new Rectangle(rcBounds.X + dataBarWidth, rcBounds.Y, rcBounds.Width - dataBarWidth, rcBounds.Height);
            base.Render(g, rcBounds);
            // bufferedImage, as it stands after base.Render, is copied into the composite at the
            // right edge of the label column. The label column is then painted white and the label
            // is drawn in it, right-aligned and vertically centred.
            bufGraph.DrawImage(bufferedImage, dataBarWidth, 0);

            RectangleF r = new RectangleF(0, 0, dataBarWidth, (float)cellBounds.Height);
            bufGraph.FillRectangle(Brushes.White, r);
            bufGraph.DrawString(label, font, brush, r, rightFormat);
            bufGraph.Dispose();
            // Only the SolidBrush created from cs is disposed, because Brushes.Black is a shared
            // system brush.
            if (cs != null) brush.Dispose();

            bufferedImage.Dispose();
            // The old image is disposed and the composite takes its place, so bufferedImage ends
            // up owning the full-cell picture.
            bufferedImage = image;

            g.DrawImage(image, cellBounds.X, cellBounds.Y);
        }
    }
}
