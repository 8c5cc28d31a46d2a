/*
 * Holds a named rectangular zone with a base color and an enabled flag, and can return the
 * rectangle's four corners as a point array.
 */
namespace GarroTix.WinForms
{
	using System;
	using System.Windows.Forms;
	using System.Drawing;



	#region DropZoneArea

	[Serializable]
	public class DropZoneArea
	{
		private string name;
		private Rectangle area;
		private Color baseColor;
		/// <summary>
		/// New zones start enabled; the parameterless constructor leaves the name null and the area
		/// and color empty.
		/// </summary>
		private bool enabled = true;
		
		public DropZoneArea()
		{
		}

		public DropZoneArea( string n, Rectangle area, Color baseColor )
		{
			this.name = n;
			this.area = area;
			this.baseColor = baseColor;
		}

		public DropZoneArea( string n, int x, int y, int w, int h, Color baseColor )
			: this( n, new Rectangle(x, y, w, h), baseColor )
		{
		}

		public string Name
		{
			get
			{
				return this.name;
			}
			set
			{
				this.name = value;
			}
		}

		public Rectangle Area
		{
			get
			{
				return this.area;
			}
			set
			{
				this.area = value;
			}
		}

		public Color BaseColor
		{
			get
			{
				return this.baseColor;
			}
			set
			{
				this.baseColor = value;
			}
		}

		public bool Enabled
		{
			get
			{
				return this.enabled;
			}
			set
			{
				this.enabled = value;
			}
		}

		public Point[] AreaPoints
		{
			get
			{
				// Builds a new array on every read, in the order top-left, top-right,
				// bottom-right, bottom-left; for an area at (10,20) sized 30×40 that gives
				// (10,20), (40,20), (40,60), (10,60).
				Point[] pt = new Point[4];
				pt[0] = new Point( area.X, area.Y );
				pt[1] = new Point( area.X + area.Width, area.Y );
				pt[2] = new Point( area.X + area.Width, area.Y + area.Height );
				pt[3] = new Point( area.X, area.Y + area.Height );

				return pt;
			}
		}
	}
	#endregion //DropZoneArea
}
