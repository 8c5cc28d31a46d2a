using System.Windows.Forms;

namespace GarroTix.WinForms
{
	/// <summary>
	/// A tool strip combo box that gets Enter in its own KeyDown (ElementFinder runs the search
	/// there) instead of letting the form treat it as a dialog key.
	/// </summary>
	public class HandledToolStripComboBox : ToolStripComboBox
	{
		protected override bool ProcessDialogKey(Keys keyData)
		{
			if (keyData == Keys.Return)
			{
				KeyEventArgs e = new KeyEventArgs(keyData);
				OnKeyDown(e);
				if (e.Handled || e.SuppressKeyPress) return true;
			}
			return base.ProcessDialogKey(keyData);
		}
	}
}
