// The strongly typed resource class of ElementFinder's toolbar images (Properties\Resources.resx).
namespace GarroTix.WinForms.Properties
{
	/// <summary>
	/// Gives typed access to the bitmaps stored under the embedded resource name
	/// "GarroTix.WinForms.Properties.Resources" in this assembly; every image property below reads
	/// through the one shared ResourceManager and the Culture set on this class.
	/// </summary>
	internal class Resources
	{
		private static global::System.Resources.ResourceManager resourceMan;
		private static global::System.Globalization.CultureInfo resourceCulture;

		internal static global::System.Resources.ResourceManager ResourceManager
		{
			get
			{
				// The manager is built on the first read and kept, so later lookups reuse the same
				// instance.
				if (resourceMan == null)
					resourceMan = new global::System.Resources.ResourceManager("GarroTix.WinForms.Properties.Resources", typeof(Resources).Assembly);
				return resourceMan;
			}
		}

		/// <summary>
		/// While this stays null, which is its default, lookups use the current thread's UI
		/// culture, as ResourceManager does with a null culture; setting it changes the culture for
		/// every image property at once.
		/// </summary>
		internal static global::System.Globalization.CultureInfo Culture
		{
			get { return resourceCulture; }
			set { resourceCulture = value; }
		}

		/// <summary>
		/// When no resource has this name, GetObject gives null and the property returns null. A
		/// resource under this name that is not a bitmap makes the cast throw InvalidCastException.
		/// The same holds for each image property below.
		/// </summary>
		internal static System.Drawing.Bitmap OlapHeirarchy
		{
			get { return (System.Drawing.Bitmap)ResourceManager.GetObject("OlapHeirarchy", resourceCulture); }
		}

		internal static System.Drawing.Bitmap OlapMember
		{
			get { return (System.Drawing.Bitmap)ResourceManager.GetObject("OlapMember", resourceCulture); }
		}

		internal static System.Drawing.Bitmap Search
		{
			get { return (System.Drawing.Bitmap)ResourceManager.GetObject("Search", resourceCulture); }
		}

		internal static System.Drawing.Bitmap SearchExecute
		{
			get { return (System.Drawing.Bitmap)ResourceManager.GetObject("SearchExecute", resourceCulture); }
		}

		internal static System.Drawing.Bitmap sysOdaberiNista
		{
			get { return (System.Drawing.Bitmap)ResourceManager.GetObject("sysOdaberiNista", resourceCulture); }
		}

		internal static System.Drawing.Bitmap sysOdaberiSve
		{
			get { return (System.Drawing.Bitmap)ResourceManager.GetObject("sysOdaberiSve", resourceCulture); }
		}

		internal static System.Drawing.Bitmap sysPomakniDolje
		{
			get { return (System.Drawing.Bitmap)ResourceManager.GetObject("sysPomakniDolje", resourceCulture); }
		}

		internal static System.Drawing.Bitmap sysPomakniGore
		{
			get { return (System.Drawing.Bitmap)ResourceManager.GetObject("sysPomakniGore", resourceCulture); }
		}

		internal static System.Drawing.Bitmap sysPromjeniPonisti
		{
			get { return (System.Drawing.Bitmap)ResourceManager.GetObject("sysPromjeniPonisti", resourceCulture); }
		}

		internal static System.Drawing.Bitmap sysPromjeniPotvrdi
		{
			get { return (System.Drawing.Bitmap)ResourceManager.GetObject("sysPromjeniPotvrdi", resourceCulture); }
		}
	}
}
