using GarroTix.Orion.Core;

namespace GarroTix.Orion.Objekti {
	/// <summary>
	/// osnovni interfejs koji posjeduje svaki objekt koji se može identificirati u sistemu 
	///  npr mogu imati objekt dokument koji ima i liste svojih pripadajućih dokumenata prilikom serijalizacije 
	/// - ako ima listu tada treba da nasljeđuje IElementi interfejs koji mu govori da ima listu svojih elemenata i način kako ih pronaći 
	///  - u tom slučaju u svojoj propertiji sadržavati listu svojih pripadajućih elemenata koje ima => npr IElementiObjekta će  imati sada svoju pripdajuću listu ElementiObjektaStrukturaStranica i IElementiObjektaPredefiniraneStruktureSite 
	/// </summary>
	public interface IObjekt : IOsnovniObjekt, IParticle, ISubParticle, IOID, IPropertyChangedEventProvider {
		/// <summary>
		/// Lista's string indexer searches by a property named exactly "Oznaka". Renaming it breaks
		/// that lookup.
		/// </summary>
		string Oznaka { get; set; }
		string Naziv { get; set; }
		string Opis { get; set; }
	}
}
