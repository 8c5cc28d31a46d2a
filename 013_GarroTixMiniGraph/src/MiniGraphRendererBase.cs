/*
 * Shared state for mini-graph renderers: a configuration plus display flags and images. Setting
 * ShowContent, ShowBorder, DrawCellBackground or BackgroundImage raises OnGraphSettingsChanged;
 * BufferedImage is stored silently. Assigning a different non-null Configuration reloads the graph
 * from its SavedGraph string.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GarroTix.MiniGraph
{
	public abstract class MiniGraphRendererBase
	{
		// ------------------------------------------------------------------
        // Public members
        //
        #region Public members
		[field: NonSerialized]
		public event GraphSettingsChanged OnGraphSettingsChanged; 		

		public IMiniGraphConfiguration Configuration
		{
			get
			{
				return configuration;
			}
			set
			{
				// Reassigning the same reference does nothing, and null is stored without loading.
				if(configuration != value)
				{
					configuration = value;
					if(configuration != null)
						LoadGraphFromString(configuration.SavedGraph);
				}								
			}
		}
		public virtual void LoadGraphFromString(string cfg)
		{
			// The base version writes the string back to the configuration, so from the
			// Configuration setter it leaves SavedGraph unchanged; Configuration must be non-null
			// here.
			Configuration.SavedGraph = cfg;
		}		
		#endregion
		// ------------------------------------------------------------------
        // Internal members
        //
		#region Internal members		

		internal IMiniGraphConfiguration configuration = null;
		internal bool showContent = false;
		internal bool showBorder = true;
		internal bool drawCellBackground = true;
		internal Image backgroundImage = null;
		internal Image bufferedImage = null;	
		#endregion
		// ------------------------------------------------------------------
        // Internal methods
        //
		#region Internal methods
		internal void RaiseGraphSettingsChanged()
		{
			// Needed because the event is null until a handler is attached.
			if(OnGraphSettingsChanged != null) OnGraphSettingsChanged();
		}
	
		public bool ShowContent
		{
			get
			{
				return showContent;
			}
			set
			{
				showContent = value;
				RaiseGraphSettingsChanged();
			}
		}
		public bool ShowBorder
		{
			get
			{
				return showBorder;
			}
			set
			{
				showBorder = value;
				RaiseGraphSettingsChanged();
			}
		}
		public bool DrawCellBackground
		{
			get
			{
				return drawCellBackground;
			}
			set
			{
				drawCellBackground = value;
				RaiseGraphSettingsChanged();
			}
		}
		public Image BackgroundImage
		{
			get
			{
				return backgroundImage;
			}
			set
			{
				backgroundImage = value;
				RaiseGraphSettingsChanged();
			}
		}
		public Image BufferedImage
		{
			get
			{
				return bufferedImage;
			}
			set
			{
				bufferedImage = value;				
			}
		}
		#endregion
	
	}
}
