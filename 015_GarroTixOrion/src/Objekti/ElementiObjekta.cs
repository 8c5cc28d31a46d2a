using System;
using GarroTix.Orion.Core;

namespace GarroTix.Orion.Objekti {
	/// <summary>
	/// ovo je lista koja sadrži elemente kao npr Firme do kojih možemo doći ako znamo id objekta firme 
	/// bitna je da je zgodna za sortiranje i filtriranje i da se elementi idu referencom 
	/// </summary>
	[Serializable]
	public class ElementiObjekta : Lista<IElement>, IElementiObjekta {
		/// <summary>
		/// Items are IElement, which themselves carry Elementi, so lists of this type can nest to
		/// any depth.
		/// </summary>
		public ElementiObjekta() : base() { }

		public override string ToString() {
			return base.ToString();
		}
	}
}
