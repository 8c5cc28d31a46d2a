namespace GarroTix.WinForms
{
	/// <summary>Raised by DropZone with the name of the area ("rows", "columns", "filter", "measures", "params") that took the drop.</summary>
	public delegate void DropZoneDrop(string zoneName, System.Windows.Forms.DragEventArgs e);
}
