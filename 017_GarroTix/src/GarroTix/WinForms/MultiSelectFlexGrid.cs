/*
 * Keeps its own list of selected cell ranges so that several ranges can show as highlighted at
 * once. OnAfterSelChange updates the list after each selection change, IsCellHighlighted reads it
 * when cells are painted, and GetSelections returns it as a new array. A left click near the right
 * edge of a fixed header cell opens the filter editor for that column when filtering is on.
 */
using System;
using System.Collections;

namespace GarroTix.WinForms
{
	public class MultiSelectFlexGrid : GarroTix.WinForms.FlexCalc
	{
		/// <summary>
		/// Holds CellRange values in the order they were added.
		/// </summary>
		private ArrayList _selections = new ArrayList();

		public MultiSelectFlexGrid()
		{
			this.MouseMove+=new System.Windows.Forms.MouseEventHandler(_flex_MouseMove);
			this.MouseClick+=new System.Windows.Forms.MouseEventHandler(_flex_MouseClick);
		}

		#region Public Methods

		public void InitCalc()
		{
			InitCalcInternal();
		}

		public void InitCalcOff()
		{
			InitCalcInternalOff();
		}

		#endregion

		#region Private event processing

		private void _flex_MouseClick(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			C1.Win.C1FlexGrid.C1FlexGrid flex = (C1.Win.C1FlexGrid.C1FlexGrid)sender;

			if(flex.AllowFiltering && e.Button == System.Windows.Forms.MouseButtons.Left)
			{
				int cellRight = flex.GetCellRect(flex.MouseRow, flex.MouseCol).Right;
				int x = e.X;

				int htRow = this.MouseRow;
				int htCol = this.MouseCol;

				C1.Win.C1FlexGrid.CellRange range = flex.GetMergedRange(htRow, htCol);

				if(range.IsSingleCell)
				{
					// The click counts only within 18 pixels of the right edge: if the cell's
					// right edge is at x=200, clicks from x=183 up qualify.
					if(flex.GetCellRect(flex.MouseRow, flex.MouseCol).Right - e.X < 18)
					{
						// Only fixed rows above the last fixed row qualify, so with two fixed rows
						// only row 0 does.
						if(flex.MouseRow < flex.Rows.Fixed - 1 && flex.MouseRow > -1)
						{
							flex.EditFilter(flex.MouseCol);
						}
					}
				}
				else
				{
					// Merged headers use the same edge test, measured against the hit cell.
					if(flex.GetCellRect(htRow, htCol).Right - e.X < 18)
					{
						if(htRow < flex.Rows.Fixed - 1 && htCol > -1)
						{
							flex.EditFilter(htCol);
						}
					}
				}
			}
		}

		private void _flex_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			C1.Win.C1FlexGrid.C1FlexGrid flex = (C1.Win.C1FlexGrid.C1FlexGrid)sender;
		}
		#endregion

		#region Override properties

		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		[System.ComponentModel.Browsable(false)]
		public new C1.Win.C1FlexGrid.SelectionModeEnum SelectionMode
		{
			get{ return base.SelectionMode; }
			// Assignments are ignored, so the mode stays as the base grid holds it.
			set{}
		}

		public C1.Win.C1FlexGrid.CellRange[] GetSelections()
		{
			return (C1.Win.C1FlexGrid.CellRange[])_selections.ToArray(typeof(C1.Win.C1FlexGrid.CellRange));
		}

		#endregion

		#region Overriden methods

		public override bool IsCellHighlighted(int row, int col)
		{
			if(base.DesignMode)
				return false;

			bool mergedHighlignted = false;

			foreach(C1.Win.C1FlexGrid.CellRange range in _selections)
			{
				if(range.Contains(row,col))
				{
					mergedHighlignted = true;
					break;
				}
			}
			if(mergedHighlignted)
			{
				// A cell in a stored range is highlighted only if its user data type name matches
				// one of the listed names.
				object oUserData = GetUserData(row,col);
				if(oUserData != null)
				{
					switch (oUserData.GetType().Name)
					{
						case "Cell":
						case "QueryStaticReportCell":
						case "QueryTableCell":
						case "Member":
						case "QueryStaticReportMember":
							// The cursor cell is left unhighlighted while its focus rectangle
							// shows or an editor is open.
							if(IsCellCursor(row,col) && ((FocusRect != C1.Win.C1FlexGrid.FocusRectEnum.None && Focused) || Editor != null)) return false;
							return true;
						default:
							return false;
					}
				}
				return false;
			}
			else
				return mergedHighlignted;
		}

		override protected void OnAfterSelChange(C1.Win.C1FlexGrid.RangeEventArgs e)
		{
			if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Shift) !=0)
			{
				// With Shift held, the last range is dropped so the extended range replaces it.
				if(_selections.Count > 0)_selections.RemoveAt(_selections.Count-1);
			}
			else if((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Control) ==0)
			{
				// Without Ctrl, the old ranges are repainted before the list is cleared so their
				// highlight disappears.
				if(this.Visible && this.Redraw)
				{
					foreach(C1.Win.C1FlexGrid.CellRange range in this._selections)
					{
						this.Invalidate(range);
					}
				}
				_selections.Clear();
			}

			bool alreadySelected = false;

			// A new range that equals or lies inside a stored range is not added; for example,
			// rows 2–3 inside stored rows 1–5 with the same columns.
			foreach(C1.Win.C1FlexGrid.CellRange range in _selections)
			{
				if( (	range.r1 == e.NewRange.r1
					&&	range.r2 == e.NewRange.r2
					&&	range.c1 == e.NewRange.c1
					&&	range.c2 == e.NewRange.c2)
					||	(	range.r1 <= e.NewRange.r1
						&&	range.r2 >= e.NewRange.r2
						&&	range.c1 <= e.NewRange.c1
						&&	range.c2 >= e.NewRange.c2))
				{
					alreadySelected = true;
					break;
				}
			}

			if(!alreadySelected)
				_selections.Add(e.NewRange);

			base.OnAfterSelChange (e);

		}
		#endregion
	}
}
