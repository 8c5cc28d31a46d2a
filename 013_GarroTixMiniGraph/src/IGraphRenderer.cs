using System.Drawing;
using System.Windows.Forms;

namespace GarroTix.MiniGraph
{
    /// <summary>
    /// A renderer that draws one configuration's mini graph into a grid cell.
    /// </summary>
    public interface IGraphRenderer
    {
        IMiniGraphConfiguration Configuration { get; set; }
        Image BufferedImage { get; set; }
        void LoadGraphFromString(string cfg);
        void Render(Graphics g, Rectangle cellBounds);
        Control GetGraphControl(Rectangle cellBounds);
    }

    public delegate void GraphSettingsChanged();
}
