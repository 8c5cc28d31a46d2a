/*
 * Keeps layout regions in insertion order and caps their number at MaxCount, checked on each
 * insert. It also holds an orientation and hands Identification, Key, Caption and Description to
 * an inner SubParticle, so those four properties live there and not in this list.
 */
using System;
using System.Collections.ObjectModel;
using GarroTix.Orion.Core;

namespace GarroTix.Orion.Layout
{
	/// <summary>
	/// Ordered list of layout regions. Adding past MaxCount throws InvalidOperationException; the
	/// default MaxCount sets no limit.
	/// </summary>
	[Serializable]
	public class LayoutElements : Collection<ILayoutElement>, ILayoutElements
	{
		SubParticle particle = new SubParticle();
		int maxCount = int.MaxValue;
		LayoutOrientationEnum direction = LayoutOrientationEnum.Vertical;

		protected override void InsertItem(int index, ILayoutElement item)
		{
			// Add and Insert both pass through here, so with MaxCount 2 and two items a third Add
			// throws. Lowering MaxCount below Count keeps the items but blocks any further insert.
			if (Count >= maxCount)
				throw new InvalidOperationException(string.Format("The layout list holds at most {0} elements.", maxCount));
			base.InsertItem(index, item);
		}

		public int MaxCount
		{
			get { return maxCount; }
			set { maxCount = value; }
		}

		public LayoutOrientationEnum Direction
		{
			get { return direction; }
			set { direction = value; }
		}

		public IPID Identification
		{
			get { return particle.Identification; }
			set { particle.Identification = value; }
		}

		public string Key
		{
			get { return particle.Key; }
			set { particle.Key = value; }
		}

		public string Caption
		{
			get { return particle.Caption; }
			set { particle.Caption = value; }
		}

		public string Description
		{
			get { return particle.Description; }
			set { particle.Description = value; }
		}
	}
}
