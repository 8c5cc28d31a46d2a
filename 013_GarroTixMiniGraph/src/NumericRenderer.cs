/*
 * Computes one summary figure from a graph's value matrix and hands it back through the
 * configuration rather than drawing text. On the first Render while is_formated_value_calculated
 * is false or missing, it sums or picks cells according to MergeRows and MergeColumns. It stores
 * the formatted text, the raw double and the done flag, and replaces bufferedImage with a new
 * cell-sized bitmap. Later calls skip that work and only draw bufferedImage at the cell position.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using GarroTix.Orion;
using GarroTix.Orion.Objekti;

namespace GarroTix.MiniGraph
{
    public class NumericRenderer : MiniGraphRendererBase, IGraphRenderer, IWizard
    {
        public NumericRenderer()
        {
        }

        public NumericRenderer(IMiniGraphConfiguration configuration)
            : this()
        {
            this.Configuration = configuration;
        }
        #region IWizard Members

        public void ShowWizard()
        {

        }

        #endregion

        public void Render(Graphics g, Rectangle cellBounds)
        {
            Rectangle rcBounds = cellBounds;
            bool recalculate = false;
            bool rerender = false;
            Graphics bufGraph = null;

            // Every figure is formatted with the measure format. A missing key gives a null
            // format, which double.ToString treats as the general format.
            string STAT_NUMBER_FORMAT = configuration.GetValue<string>("Query_Measure_Format_To_Use");
            // Recalculation happens only while this flag is false or missing, so setting it to
            // false forces new figures after ValuesY changes.
            if (!configuration.GetValue<bool>("is_formated_value_calculated")) recalculate = true;

            if (recalculate || rerender)
            {
                if (bufferedImage != null) bufferedImage.Dispose();
                // Width and height are clamped to at least 1, because a Bitmap cannot be created
                // with a zero or negative size.
                bufferedImage = new Bitmap(rcBounds.Width < 1 ? 1 : rcBounds.Width, rcBounds.Height < 1 ? 1 : rcBounds.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                bufGraph = Graphics.FromImage(bufferedImage);
                rcBounds = new Rectangle(0, 0, bufferedImage.Width, bufferedImage.Height);

                double[,] values = configuration.ValuesY;
                // r is the row count and c the column count of ValuesY. The branches that read
                // values[0, 0] or values[0, c - 1] need at least one row and one column.
                int r = values.GetLength(0);
                int c = values.GetLength(1);
                // sve moguće ćelije se zbrajaju i spajaju u jednu - SUMa se prikazuje

                string val = string.Empty;
                double doub = 0.0;
                int i, j;

                // obje opcije - SUMa su u svim retcima i kolonama
                if (configuration.MergeColumns && configuration.MergeRows)
                {
                    // With both merges every cell is summed, so [[1, 2], [3, 4]] gives 10.
                    for (i = 0; i < r; i++)
                    {
                        for (j = 0; j < c; j++)
                        {
                            doub += values[i, j];
                        }
                    }
                    val = doub.ToString(STAT_NUMBER_FORMAT);
                }
                // sve kolone u jednom redu - prikazivanje zbroja svih ćelija, prve ćelije, zadnje ćelije
                else if (configuration.MergeColumns)
                {
                    string first = ""; string last = ""; string sum = "";
                    string _all = "";
                    
                    // With columns merged only row 0 is summarised. The chosen parts appear in the
                    // order first, sum, last, joined by " | ", and the sum is also shown when
                    // neither first nor last is chosen. For row 0 = [5, 7, 9] with show_first and
                    // show_last the text is "5 | 9" in the measure format.
                    if (configuration.GetValue<bool>("show_first"))
                    {
                       doub = values[0, 0];
                       val = doub.ToString(STAT_NUMBER_FORMAT);
                       first = val; _all = first;
                    }
                    if (configuration.GetValue<bool>("show_sum") || !configuration.GetValue<bool>("show_first") && !configuration.GetValue<bool>("show_last"))
                    {
                        doub = 0.0;
                        for (j = 0; j < c; j++)
                        {
                            doub += values[0, j];
                        }

                        val = doub.ToString(STAT_NUMBER_FORMAT);
                        sum = val;
                        if (!String.IsNullOrEmpty(_all))
                        {
                            _all += " | " + sum;
                        }
                        else
                        {
                            _all = sum;
                        }
                    }
                    if (configuration.GetValue<bool>("show_last"))
                    {
                        // doub keeps whichever figure was computed last, so nonformated_value is
                        // the last part shown: 9 in the example above, or the sum when only the
                        // sum is shown.
                        doub = values[0, c - 1];
                        val = doub.ToString(STAT_NUMBER_FORMAT);
                        last = val;
                        if (!String.IsNullOrEmpty(_all))
                        {
                            _all += " | " + last;
                        }
                        else
                        {
                            _all = last;
                        }
                    }
                    val = _all;
                }
                // sve kolone u jednoj (određenoj) koloni -- akumulira se dubinski
                else if (configuration.MergeRows)
                {
                    // With rows merged column 0 is summed down all r rows; here j runs over rows.
                    for (j = 0; j < r; j++)
                    {
                        doub += values[j, 0];
                    }
                    val = doub.ToString(STAT_NUMBER_FORMAT);
                }

                // Results go back into the configuration as a string, a boxed double and a bool,
                // so readers must use GetValue<string>, GetValue<double> and GetValue<bool>. With
                // neither merge flag set, val stays empty and doub stays 0, so formated_value is
                // "" and nonformated_value is 0.0.
                configuration.SetValue("formated_value", val);
                configuration.SetValue("nonformated_value", doub);
                configuration.SetValue("is_formated_value_calculated", true);
                bufGraph.Dispose();
            }

            // When the recalculation is skipped, whatever bufferedImage already holds is drawn,
            // and nothing is drawn while it is still null.
            if (bufferedImage != null) g.DrawImage(bufferedImage, cellBounds.X, cellBounds.Y);
        }

        public Control GetGraphControl(Rectangle cellBounds)
        {
            return null;
        }
    }
}
