/*
 * Base for a mini-graph attached to a C1FlexGrid, holding the grid and its table of renderers.
 */
using C1.Win.C1FlexGrid;

namespace GarroTix.MiniGraph
{	
	public abstract class MiniGraphBase
	{
		// ------------------------------------------------------------------
        // Public members
        //
        #region Public members
		public bool Active
		{
			get
			{
				// Needs both owner-draw mode and at least one renderer; grid must be assigned
				// before this is read.
				return grid.DrawMode == DrawModeEnum.OwnerDraw && renderers.AllRenderers.Count > 0;
			}
		}
		#endregion
		// ------------------------------------------------------------------
        // Internal Members
        //
        #region Internal members
		internal C1FlexGrid grid;
		internal RendererTable renderers = new RendererTable();   
		#endregion
	}
}
