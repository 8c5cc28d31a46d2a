using System.Globalization;

namespace GarroTix.WinForms
{
	/// <summary>A control that reloads its captions from its resources for another culture.</summary>
	public interface ILocalizableControl
	{
		void ApplyCulture(CultureInfo culture);
	}
}
