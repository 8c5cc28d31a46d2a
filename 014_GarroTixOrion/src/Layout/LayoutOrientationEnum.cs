namespace GarroTix.Orion.Layout {
/// <summary>
/// Orijentacija layouta
/// </summary>
public enum LayoutOrientationEnum
{
	/// <summary>
	/// Vertikala
	/// </summary>
	Vertical,
	/// <summary>
	/// Horizontala
	/// </summary>
	Horizontal
}
}
