using System;
using GarroTix.Orion.Core;

namespace GarroTix.Orion.Objekti {
	/// <summary>
	/// samostalni objekt koji je dio liste ElementiObjekta i ima listu svojih elemenata = 0 ali može imati svoja svojstva.
	/// Primjeri za to bio indeks sa slštom da se može predložit nova šifra i u parodnoj varijablti da se čuva indesk, to pitanje ostaje namjerno nedorečteno
	/// koliko taj indeks može imati svojih svojstava? Ovo je vezano u vezi Šifarnika koji je hijerarhiski ako se odlučimo za zritualni prikaz 
	/// hijerarhije šifarnika a ako on nije prikazan onda se na njega gleda s čeljišta odnosa nadređenosti između njih 
	/// </summary>
	[Serializable]
	public class Element : Objekt, IElement {		
		/// <summary>
		/// The display text is Naziv, so an element without Naziv shows as null.
		/// </summary>
		public override string ToString() {
			return Naziv;
		}

		/// <summary>
		/// Each element starts with its own empty child list, which GetRecursive descends into
		/// through IElementi.
		/// </summary>
		internal ElementiObjekta elementi = new ElementiObjekta();
		public virtual ElementiObjekta Elementi {
			get { return elementi; }
			// Replacing the whole list raises PropertyChanged; changes inside the list do not go
			// through here.
			set { elementi = value; OnPropertyChanged("Elementi"); }
		}
		public Element() : base() { }
	}
}
