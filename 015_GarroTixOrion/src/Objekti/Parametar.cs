/*
 * Named parameter holding an untyped value and an optional IParametri reference. The constructors
 * write the naziv field directly, so creating one raises no PropertyChanged. Unlike Objekt's
 * properties, the Vrijednost and SerializationContent setters do not notify either.
 */
namespace GarroTix.Orion.Objekti {

    using System;

    [Serializable]
    public class Parametar : Objekt, IParametar {
        public Parametar() {
        }

        public Parametar( string naziv ) {
            this.naziv = naziv;
        }

        public Parametar( string naziv, object vrijednost ) : this( naziv ) {
            this.naziv = naziv;
            this.vrijednost = vrijednost;
        }

        /// <summary>
        /// Serijalizirani parametar mora biti setiran samo sa konstruktorom sa serializationContent!!!
        /// </summary>
        public Parametar( IParametri serializationContent, string naziv, object vrijednost )
            : this( naziv, vrijednost ) {
            this.serializationContent = serializationContent;
        }

        /// <summary>
        /// Any object, including null, is stored as given; nothing checks its type.
        /// </summary>
        private object vrijednost;

        public object Vrijednost {
            get {
                return vrijednost;
            }
            set {
                vrijednost = value;
            }
        }

        IParametri serializationContent;

        public IParametri SerializationContent {
            get {
                return serializationContent;
            }
            set {
                serializationContent = value;
            }
        }
    }
}
