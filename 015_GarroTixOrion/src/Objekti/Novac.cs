/*
 * Holds an amount of money as a decimal kept at two places. The constructor, the Vrijednost setter
 * and every arithmetic operator (through the constructor) round the result, so no path stores more
 * digits. Values come in from decimals or from strings such as "12.50 kn" through ConvertFrom.
 * They go out implicitly as a decimal or as the display text from ToString.
 */
namespace GarroTix.Orion.Objekti {

    using System;

    [Serializable]
    public class Novac : IComparable {
        /// <summary>
        /// Zero with a scale of one, i.e. 0.0; only the parameterless constructor leaves it in
        /// place.
        /// </summary>
        decimal vrijednost = new decimal( 0, 0, 0, false, 1 );

        public Novac() {
        }
        public Novac( object v ) {
            vrijednost = ConvertFrom( v );
        }

        /// <summary>
        /// Vraća decimal vrijednost novca u slučaju znane pretvorbe.
        /// </summary>
        /// <param name="o">objekt koji se želi pretvoriti u Novac</param>
        public static decimal ConvertFrom( object o ) {
            decimal d = new decimal( 0, 0, 0, false, 1 );
            // A null argument throws NullReferenceException here, before any conversion is tried.
            Type t = o.GetType();
            if( t == typeof( decimal ) ) {
                // decimal.Round uses banker's rounding, so 2.345 becomes 2.34 and 2.355 becomes
                // 2.36.
                d = decimal.Round( (decimal)o, 2 );
            } else {
                try {
                    // Other types go through their string form, lower-cased with "kn" removed and
                    // parsed in the current culture. For example "12.50 KN" becomes "12.50 ",
                    // which gives 12.50 where the period is the decimal separator. Surrounding
                    // spaces parse, but other text ends in the exception below.
                    d = decimal.Round( Convert.ToDecimal( o.ToString().ToLower().Replace( "kn", "" ) ), 2 );
                } catch( Exception e ) {
                    throw new Exception( string.Format( "Pretvorba iz {0} nije implementirana.", t, e ) );
                }
            }

            return d;
        }

        [System.ComponentModel.CategoryAttribute( "" )]
        [System.ComponentModel.DescriptionAttribute( "" )]
        [System.ComponentModel.BrowsableAttribute( true )]
        public decimal Vrijednost {
            get {
                return vrijednost;
            }
            set {
                vrijednost = decimal.Round( value, 2 );
            }
        }

        /// <summary>
        /// POZOR: Nasuprot svim ostalim ToString metodama koje se koriste u 
        /// Orion-u ova metoda stvara string pogodan za prikaz u Orion listama i drugdje.
        /// </summary>
        public override string ToString() {
            // The n format adds group separators and two decimals in the current culture, e.g.
            // 1234.5 shows as "1,234.50 kn" under an English culture.
            return String.Format( "{0:n} kn", decimal.Round( vrijednost, 2 ) );
        }

        /// <summary>
        /// Short cast to decimal
        /// </summary>
        public decimal ToDecimal() {
            return vrijednost;
        }
        /// <summary>
        /// Metoda koja se koristi za sortiranje novca kao stringa
        /// </summary>
        /// <param name="obj"></param>
        public int CompareTo( object obj ) {
            // Orders by amount, not by display text; a non-Novac argument throws
            // InvalidCastException and null throws NullReferenceException.
            return vrijednost.CompareTo( ( (Novac)obj ).Vrijednost );
        }

        /// <summary>
        /// Short operator
        /// </summary>
        public static implicit operator decimal( Novac n ) {
            return n.Vrijednost;
        }

        public static implicit operator string( Novac val ) {
            return val.ToString();
        }

        public static implicit operator Novac( decimal val ) {
            return new Novac( val );
        }

        /// <summary>
        /// Parses through ConvertFrom, so text that does not parse throws during the conversion.
        /// </summary>
        public static implicit operator Novac( string val ) {
            return new Novac( val );
        }

        public static Novac operator +( Novac n1, Novac n2 ) {
            return new Novac( n1.Vrijednost + n2.Vrijednost );
        }

        public static Novac operator -( Novac n1, Novac n2 ) {
            return new Novac( n1.Vrijednost - n2.Vrijednost );
        }

        public static Novac operator *( Novac n1, Novac n2 ) {
            return new Novac( n1.Vrijednost * n2.Vrijednost );
        }

        /// <summary>
        /// Each operator builds a new Novac, so the result is rounded again: 10.00 / 3 gives 3.33,
        /// and a zero divisor throws DivideByZeroException.
        /// </summary>
        public static Novac operator /( Novac n1, Novac n2 ) {
            return new Novac( n1.Vrijednost / n2.Vrijednost );
        }

        public static Novac operator +( Novac n1, decimal n2 ) {
            return new Novac( n1.vrijednost + n2 );
        }

        public static Novac operator -( Novac n1, decimal n2 ) {
            return new Novac( n1.vrijednost - n2 );
        }

        public static Novac operator *( Novac n1, decimal n2 ) {
            return new Novac( n1.vrijednost * n2 );
        }

        public static Novac operator /( Novac n1, decimal n2 ) {
            return new Novac( n1.vrijednost / n2 );
        }

        public static Novac operator +( decimal n1, Novac n2 ) {
            return new Novac( n1 + n2.Vrijednost );
        }

        public static Novac operator -( decimal n1, Novac n2 ) {
            return new Novac( n1 - n2.Vrijednost );
        }

        public static Novac operator *( decimal n1, Novac n2 ) {
            return new Novac( n1 * n2.Vrijednost );
        }

        public static Novac operator /( decimal n1, Novac n2 ) {
            return new Novac( n1 / n2.Vrijednost );
        }
    }
}
