using System.Collections.Generic;

namespace GarroTix.Orion.Objekti {
	/// <summary>
	/// Klasa za čuvanje informacija o pojedinom predlošku
	/// </summary>
	public class PredlozakInfo {
		/// <summary>
		/// These are public fields with no checks. The six-argument constructor leaves name and
		/// nameField null.
		/// </summary>
		public string id;				// id predloška, služi za identifikaciju pri pokretanju wizarda za izradu predløžaka
		public string table;			// tablica u kojoj se nalaze predlošci
		public string idField;			// ime polja u kojem je zapisan id predloška (PID)
		public string templateField;	// ime polja u kojem se nalazi sam predložak
		public string queryField;		// ime polja u kojem je zapisan query kojim se izvlače parametri predloška
		public string name;             // preporučeno ime za upisivanje u bazu, tipa specnaziv, particija i još štogod
		public string nameField;        // ime polja u kojem treba pisati naziv predloška
		public List<string> fields;		// ime polja u predlošku koja treba ažurirati
		public PredlozakInfo(string id, string table, string idField, string templateField, string queryField, List<string> fields) {
			this.id				= id;
			this.table			= table;
			this.idField		= idField;
			this.templateField  = templateField;
			this.queryField		= queryField;
			// The caller's list is kept, not copied, so later changes to it show up here.
			this.fields			= fields;
		}
        public PredlozakInfo(string id, string table, string idField, string templateField, string queryField, string nameField, string name, List<string> fields) {
            this.id             = id;
            this.table          = table;
            this.idField        = idField;
            this.templateField  = templateField;
            this.queryField     = queryField;
            this.fields         = fields;
            this.nameField      = nameField;
            this.name           = name;
        }
    }
}
