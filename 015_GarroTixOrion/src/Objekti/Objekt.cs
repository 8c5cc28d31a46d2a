namespace GarroTix.Orion.Objekti {

    using System;

    [Serializable]
    public class Objekt : OsnovniObjekt, IObjekt {
        #region Konstruktori
        public Objekt() {
        }

        public Objekt( string naziv ) {
            this.naziv = naziv;
        }

        public Objekt( string naziv, string oznaka ) : this( naziv ) {
            this.oznaka = oznaka;
        }
        #endregion

        private string oznaka;

        /// <summary>
        /// Oznaka objekta, mora biti obavezno unikatna u svim klasama koje nasljeđuju od i teoretski bi trebala 
        /// biti string oblika: P-Proizvod - ona bi se slala u web servis.
        /// </summary>
        public string Oznaka {
            get {
                return oznaka;
            }
            set {
                oznaka = value;
                OnPropertyChanged( "Oznaka" );
            }
        }

        internal string naziv;

        /// <summary>
        /// Naziv objekta - dapače preporako je koristiti Naziv umjesto Oznaka jer je to
        /// što je Name u .Net-u, čak ako bude bilo potrebna konverzija imena.
        /// </summary>
        public string Naziv {
            get {
                return naziv;
            }
            set {
                naziv = value;
                OnPropertyChanged( "Naziv" );
            }
        }

        private string opis;

        /// <summary>
        /// ima opcionalnu namjenu - nije nužno popunjavati ovaj podatak, ali može biti korisno za dodatne informacije o objektu   
        /// </summary>
        public string Opis {
            get {
                return opis;
            }
            set {
                opis = value;
                OnPropertyChanged( "Opis" );
            }
        }

        /// <summary>
        /// Ovim se šalje naziv objekta u svim gui display-ima.
        /// </summary>
        /// <returns>u biti je ovo isto kao i poziv svojstva Naziv</returns>
        public override string ToString() {
            return naziv;
        }

        #region IParametar implementation
        public string Key {
            get {
                return Oznaka;
            }
            set {
                Oznaka = value;
            }
        }

        public string Caption {
            get {
                return Naziv;
            }
            set {
                Naziv = value;
            }
        }

        public string Description {
            get {
                return Opis;
            }
            set {
                Opis = value;
            }
        }
        #endregion

        /// <summary>
        /// A particle without a window of its own has nothing to bring to the front.
        /// </summary>
        public virtual void FocusEnsure() {
        }
    }
}
