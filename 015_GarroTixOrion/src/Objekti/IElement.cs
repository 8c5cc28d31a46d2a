 
namespace GarroTix.Orion.Objekti {
	/// <summary>
	/// Element jedan od pet osnovih elemenata OS-srza koji se na ovom mjestu ne definiraju
	/// </summary>
	public interface IElement : IObjekt, IElementi {
		/// <summary>
		/// Because IElement also extends IElementi, Lista.GetRecursive descends into each element's
		/// own Elementi.
		/// </summary>
		string ToString();
	}
}
