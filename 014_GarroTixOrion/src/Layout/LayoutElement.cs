/*
 * Layout node with a name, a size, a Percents flag and a child collection of elements, so layouts
 * can nest into a tree.
 */
using GarroTix.Orion.Core;

namespace GarroTix.Orion.Layout
{
	public class LayoutElement : SubParticle, ILayoutElement
	{
		string name;
		int surfacePercent;
		/// <summary>
		/// Each instance gets its own collection, so Elements is non-null unless a caller assigns
		/// null.
		/// </summary>
		ILayoutElements elements = new LayoutElements();
		bool percents=false;

		public LayoutElement(string name, int surfacePercent)
		{
			this.name=name;
			this.surfacePercent=surfacePercent;
		}

		#region ILayoutElement Members

		public string Name
		{
			get
			{
				return name;
			}
			set
			{
				name=value;
			}
		}

		/// <summary>
		/// Size reads and writes the surfacePercent value given to the constructor, with no range
		/// check.
		/// </summary>
		public int Size
		{
			get
			{
				return this.surfacePercent;
			}
			set
			{
				this.surfacePercent = value;
			}
		}

		public ILayoutElements Elements
		{
			get
			{
				return elements;
			}
			set
			{
				elements = value;
			}
		}

		public bool Percents
		{
			get
			{
				return this.percents;
			}
			set
			{
				this.percents = value;
			}
		}
		#endregion

	}
}
