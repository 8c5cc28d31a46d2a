using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;

namespace GarroTix.WinForms
{
	/// <summary>
	/// The result grid's Excel mode. While the calculation is on, the header row marked "CWNH"
	/// shows column letters (A from FirstDataColumn), the column marked "0WNH" in the last fixed
	/// row shows row numbers (1 from FirstDataRow), and a cell whose text starts with "=" shows
	/// the value of its formula, in which addresses such as B2 or A1:C3 name grid cells.
	/// </summary>
	public class FlexCalc : C1.Win.C1FlexGrid.C1FlexGrid
	{
		// The result layout, set by the table results before the calculation is switched on.
		public int mvarFixedRow, mvarFixedCol, mvarSumRow, mvarSumCol, mvarDataRow, mvarDataCol;

		private readonly GridCalcEngine engine;
		private readonly HashSet<long> evaluating = new HashSet<long>();

		public FlexCalc()
		{
			engine = new GridCalcEngine(this);
		}

		public int FirstDataRow { get; set; }
		public int FirstDataColumn { get; set; }
		public int LastDataRow { get; set; }
		public int LastDataColumn { get; set; }
		public bool IsFullView { get; set; }
		public bool IsCalcInitialized { get; private set; }

		protected void InitCalcInternal()
		{
			IsCalcInitialized = true;
			Invalidate();
		}

		protected void InitCalcInternalOff()
		{
			IsCalcInitialized = false;
			Invalidate();
		}

		/// <summary>The cell's address as formulas name it: column letters and row number, e.g. B3.</summary>
		public string GetAddress(int row, int col)
		{
			return ColumnLetters(col) + (row - FirstDataRow + 1).ToString(CultureInfo.InvariantCulture);
		}

		// A for FirstDataColumn, then B... Z, AA, AB...
		private string ColumnLetters(int col)
		{
			string letters = "";
			for (int n = col - FirstDataColumn + 1; n > 0; n = (n - 1) / 26)
				letters = (char)('A' + (n - 1) % 26) + letters;
			return letters;
		}

		/// <summary>The cell's value: its formula's result when its text starts with "=", else its data.</summary>
		public object Evaluate(int row, int col)
		{
			object data = GetData(row, col);
			string formula = data as string;
			if (formula == null || !formula.StartsWith("=")) return data;
			long key = ((long)row << 32) | (uint)col;
			if (!evaluating.Add(key)) throw new InvalidOperationException("Circular reference in " + GetAddress(row, col));
			try
			{
				return engine.Evaluate(formula);
			}
			finally
			{
				evaluating.Remove(key);
			}
		}

		protected override void OnOwnerDrawCell(C1.Win.C1FlexGrid.OwnerDrawCellEventArgs e)
		{
			if (IsCalcInitialized)
			{
				if (e.Row == 0 && e.Col >= FirstDataColumn && "CWNH".Equals(GetUserData(0, e.Col)))
					e.Text = ColumnLetters(e.Col);
				else if (e.Row >= Rows.Fixed && mvarFixedRow > 0 && "0WNH".Equals(GetUserData(mvarFixedRow - 1, e.Col)))
					e.Text = (e.Row - FirstDataRow + 1).ToString(CultureInfo.CurrentCulture);
				else if (e.Row >= Rows.Fixed && e.Col >= Cols.Fixed && GetData(e.Row, e.Col) is string && ((string)GetData(e.Row, e.Col)).StartsWith("="))
				{
					try
					{
						object v = Evaluate(e.Row, e.Col);
						string format = e.Style == null ? null : e.Style.Format;
						e.Text = v is IFormattable && !string.IsNullOrEmpty(format)
							? ((IFormattable)v).ToString(format, CultureInfo.CurrentCulture)
							: Convert.ToString(v, CultureInfo.CurrentCulture);
					}
					catch (Exception)
					{
						e.Text = "#ERR";
					}
				}
			}
			base.OnOwnerDrawCell(e);
		}

		// Resolves cell addresses (A1, $B$2) and ranges (A1:C3) of the grid for formulas.
		private class GridCalcEngine : CalcEngine.CalcEngine
		{
			private static readonly Regex address = new Regex(@"^\$?([A-Za-z]+)\$?([0-9]+)$");
			private readonly FlexCalc grid;

			public GridCalcEngine(FlexCalc grid)
			{
				this.grid = grid;
			}

			public override object GetExternalObject(string identifier)
			{
				string[] parts = identifier.Split(':');
				int r1, c1, r2, c2;
				if (parts.Length > 2 || !Locate(parts[0], out r1, out c1)) return null;
				if (parts.Length == 1) return new CellValue(grid, r1, c1);
				if (!Locate(parts[1], out r2, out c2)) return null;
				var cells = new List<object>();
				for (int r = System.Math.Min(r1, r2); r <= System.Math.Max(r1, r2); r++)
					for (int c = System.Math.Min(c1, c2); c <= System.Math.Max(c1, c2); c++)
						cells.Add(new CellValue(grid, r, c));
				return cells;
			}

			private bool Locate(string name, out int row, out int col)
			{
				row = col = -1;
				Match m = address.Match(name);
				if (!m.Success) return false;
				int index = 0;
				foreach (char ch in m.Groups[1].Value.ToUpperInvariant()) index = index * 26 + (ch - 'A' + 1);
				col = grid.FirstDataColumn + index - 1;
				row = grid.FirstDataRow + int.Parse(m.Groups[2].Value, CultureInfo.InvariantCulture) - 1;
				return row >= 0 && row < grid.Rows.Count && col >= 0 && col < grid.Cols.Count;
			}
		}

		// A cell named in a formula: its value is read, and its own formula evaluated, when used.
		private class CellValue : CalcEngine.IValueObject
		{
			private readonly FlexCalc grid;
			private readonly int row, col;

			public CellValue(FlexCalc grid, int row, int col)
			{
				this.grid = grid;
				this.row = row;
				this.col = col;
			}

			public object GetValue()
			{
				object v = grid.Evaluate(row, col);
				return v == DBNull.Value ? null : v;
			}
		}
	}
}
