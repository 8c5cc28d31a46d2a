/*
 * Renderer that turns off the base class's cell background, background image and border, then
 * paints the cell solid black; the control-based view is only a placeholder label.
 */
using System.Drawing;
using System.Windows.Forms;

namespace GarroTix.MiniGraph
{
	public class MapPointRenderer : MiniGraphRendererBase, IGraphRenderer
	{
		// ------------------------------------------------------------------
        // Public members
        //		
		public MapPointRenderer()
		{
			DrawCellBackground = false;
			BackgroundImage = null;
			ShowBorder = false;
		}

		public Control GetGraphControl(Rectangle cellBounds)
		{
			// Placeholder only; cellBounds is not used.
			Label tmp = new Label();
			tmp.Text = "Not implemented.";
			return tmp;			
		}
		
		public void Render(Graphics g, Rectangle cellBounds)
		{
			double[,] values = configuration.ValuesY;
			g.Clear(Color.Black);
		}
	}
}
