using System;
using System.ComponentModel;
using GarroTix.Orion.Core;

namespace GarroTix.Orion.Objekti
{
    /// <summary>
    /// Parametar pruža podatke za unos o bilo kakvom azvršivom objektu u sustavu (Agent, Modul, Stranica, Procedure, Dokument...).
    /// </summary>
    public interface IParametar
    {
        /// <summary>
        /// Naziv is the name Parametri.Add(string) and Add(string, object) set.
        /// </summary>
        string Naziv { get; set; }
        string Opis { get; set; }

        /// <summary>
        /// punjenje parametara možemo raditi za svaki tip parametra preko ove liste
        /// </summary>
        IParametri SerializationContent { get; set; }

        /// <summary>
        /// Vrijednost koju šaljemo parametru 
        /// definira se novi objekt tipa FillListener koji se aktivira dogadjajem InitControl i u njemu on može rukovati ovim parametrima 
        /// - ovim parametrom možemo u parametrima jos slati kontrole za prikaz, primjer učitavanje šifarnika
        /// </summary>
        object Vrijednost { get; set; }
    }

	/// <summary>
	/// lokacija gdje se sprema čuva se objekt, gdje je fizički smješten
	/// </summary>
	public interface ILocation {
		string Location { get; set; }
	}

	/// <summary>
	/// interesantno zaLocations, lokacija na sistemu odakle je došao neki objekt
	/// </summary>
	public interface IOrigin {
		string Origin { get; set; }
	}

	/// <summary>
	/// pitanje, da li je category pripadajuća šiframa ili objektima?
	/// teoretski jedan šifarnik najavljuje samo jednu kategoriju šifri ili više kategorija
	/// </summary>
	public interface ICategory {
		string Category { get; set; }
	}

	/// <summary>
	/// a objektu možemo kao atribut utisnuti strukturnu poziciju koja će nam dati listu isključivo u određenoj strukturnoj pozciji
	/// - ovo svojsto je pitanje načina kako pravimo listu da li pomoću one sa one stranice koja je izvor ili je lokalna ili čak klijentska lista iz koje filtriramo strukturnu poziciju <- sejvamo u block-u 
	/// </summary>
	public interface IStrukturnaPozicija {
		int StrukturnaPozicija { get; set; }
	}

	/// <summary>
	/// primjerice struktura mora ovo imati 
	/// </summary>
	public interface IVerzija {
		string Verzija { get; }
	}

	/// <summary>
	/// ovaj interfejs koristimo u nekim azveza sa wizardima primejr kad člček na linku hoće pokrenuti wized može da se zove sa vrsta stranica.csh
	/// </summary>
	public interface IWizard {
		void ShowWizard();
	}

	/// <summary>
	/// za traženje izvora podataka
	/// </summary>
	[Serializable]
	public enum UvjetKomparacije {
		/// <summary>
		/// REQUEST TO TYPE - svi primjerci koji su istog tipa
		/// worker pretraga
		/// </summary>
		PremaTipu = 1,

		/// <summary>
		/// operator NOT EQUAL
		/// </summary>
		Razlièito,
		/// <summary>
		/// operator          EQUAL
		/// </summary>
		Jednako,
		/// <summary>
		/// not contained
		/// </summary>
		NeSadrži,
		/// <summary>
		/// contained
		/// </summary>
		Sadrži,
		/// <summary>
		/// starta with
		/// </summary>
		NaPoèetku,
		/// <summary>
		/// regular expression
		/// </summary>
		RegExp,
		/// <summary>
		/// manje
		/// </summary>
		Manje,
		/// <summary>
		/// vece
		/// </summary>
		Veèe
	}

	public interface IParametarPretrage {
		/// <summary>
		/// True joins this condition with OR; false joins it with AND.
		/// </summary>
		bool Ili { get; set; }
		/// <summary>
		/// Putanja is the dotted text form of the same path that Putanje holds as segments.
		/// </summary>
		string Putanja { get; set; }
		string[] Putanje { get; set; }
		string ToString();
		/// <summary>
		/// UvjetKomparacije starts at PremaTipu = 1, so Jednako is 3 and 0 is not a named member.
		/// Numbers follow member order, so inserting a member shifts every later value.
		/// </summary>
		UvjetKomparacije Uvjet { get; set; }
		object Vrijednost { get; set; }
	}

	/// <summary>
	/// IParametri
	/// </summary>
	public interface IParametri : ILista<IParametar> {
		void Add(string naziv, object vrijednost);
		void Add(string naziv);
		/// <summary>
		/// The type Parametri was built for; null unless set.
		/// </summary>
		Type TipUnosa { get; set; }
	}
}
