namespace GarroTix.Orion.Objekti {
	/// <summary>
	/// IElementi znaèi bilo kakvu listu svojih elemenata 
	/// ovaj objekat može u svojoj propertiji sadržavati listu svojih pripadajućih elemenata koje ima => npr IElementiObjekta će  imati sada svoju pripdajuću listu ElementiObjektaStrukturaStranica i IElementiObjektaPredefiniraneStruktureSite
	/// </summary>
	public interface IElementi {
		/// <summary>
		/// GetRecursive descends into this list for any item that is not itself a list.
		/// </summary>
		ElementiObjekta Elementi { get; set; }
	}
}
