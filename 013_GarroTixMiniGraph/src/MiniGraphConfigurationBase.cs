/*
 * Holds the settings of one mini graph: a string-keyed dictionary of loosely typed values, read
 * through GetValue and written through SetValue, plus typed flags, the graph type and the list of
 * grid cells the graph covers. Renderers read their options from the dictionary, and RendererTable
 * matches cells against Coordinates. The value matrices are marked NonSerialized, so any
 * serialization that honours the attribute leaves them out of what SaveToString hands to
 * Poly.ObjectToBase64.
 */
using System;
using System.Collections.Generic;
using GarroTix.Orion;

namespace GarroTix.MiniGraph
{
    [Serializable]
    public abstract class MiniGraphConfigurationBase : IMiniGraphConfiguration
    {
        /// <summary>
        /// Sadrzi kljuc svakog MiniGrapha pomocu kojeg ce se spremati i ucitavati iz baze. Kljuc se postavlja na zapocinjanju kreiranja prikaza u DataSourceManager.CreateUsingQueryMeasure();
        /// Kljuc SAVED_DEFINITIONS.saved_key
        /// </summary>
        internal string key;
        /// <summary>
        /// Sadrzi string vrijednost definicije spremljenog prikaza pohranjene u SAVED_DEFINITIONS.saved_graph_string.
        /// Koristit ce se kod ucitavanja podataka i definicija prikaza u DataSourceManagerInternal.CreateUsingDefinitionString
        /// </summary>
        internal string savedGraph;

        /// <summary>
        /// Dictionary objekata za definicije prikaza. 
        /// IZBJEGAVAJ POSEBNE ZNAKOVE ZBOG STRINGIFICIRANJA ZA BAZU!
        /// </summary>
        private Dictionary<string, object> configurationValues = new Dictionary<string, object>();
        /// <summary>
        /// Parovi [redak;kolona] za koje je prikaz definiran
        /// </summary>
        internal List<RowCol> coordinates = new List<RowCol>();
        /// <summary>
        /// New configurations start with the numeric type.
        /// </summary>
        internal MiniGraphType miniGraphType = MiniGraphType.Numeric;
        private bool mergeRows;
        private bool mergeColumns;
        private bool mGrayscale;
        private bool inverted;
        private bool spread;
        private bool stacked;
        [NonSerialized]
        private double[,] valuesX;
        [NonSerialized]
        private double[,] valuesY;
        
        public T GetValue<T>(string key)
        {
            // A missing key yields default(T), which is false, 0.0, null or Color.Empty, so a
            // missing option reads as off or zero.
            T t = default(T);
            if (configurationValues.ContainsKey(key))
            {
                // The stored object is unboxed or cast to exactly T, so a value stored as int and
                // read as double throws InvalidCastException. Each key must be stored with the
                // type its readers use.
                t = (T)configurationValues[key];
            } 

            return t;
        }

        public void SetValue(string key, object value)
        {
            // Adds a new key or overwrites an existing one, so later readers always see the latest
            // value.
            if (!configurationValues.ContainsKey(key)) configurationValues.Add(key, value);
            else configurationValues[key] = value;
        }

        /// <summary>
        /// Merges every entry into destination, overwriting keys it already has and leaving its
        /// other keys alone. The object references are what get copied, so mutable values such as a
        /// CellStyle end up shared.
        /// </summary>
        public void CopyValues(Dictionary<string, object> destination)
        {
            try
            {
                System.Collections.Generic.Dictionary<string, object>.Enumerator en = this.configurationValues.GetEnumerator();
                string key = string.Empty;
                object val = null;
                while (en.MoveNext())
                {
                    key = en.Current.Key;
                    val = en.Current.Value;
                    if (destination.ContainsKey(key)) destination[key] = val;
                    else destination.Add(key, val);
                }
            }
            catch (Exception ex)
            {
                // Any exception, including one from a null destination, is passed to
                // Orion.Utility.E and not rethrown, so destination may be left partly filled.
                Orion.Utility.E(ex);
            }
        }

        #region IMiniGraphConfiguration Members

        public Dictionary<string, object> ConfigurationValues
        {
            get { return configurationValues; }
            // The setter replaces the dictionary reference itself, and later SetValue calls write
            // into the assigned dictionary.
            set { configurationValues = value; }
        }

        public string Key
        {
            get { return key; }
            set { key = value; }
        }

        public string SavedGraph
        {
            get { return savedGraph; }
            set { savedGraph = value; }
        }

        public List<RowCol> Coordinates
        {
            // RendererTable finds a renderer by calling Contains on this list, which relies on
            // RowCol.Equals.
            get { return coordinates; }
            set { coordinates = value; }
        }

        public MiniGraphType MiniGraphType
        {
            get { return miniGraphType; }
            set { miniGraphType = value; }
        }

        public bool MergeRowsAndColumns
        {
            // This is true only when both merge flags are on.
            get { return this.MergeColumns && this.MergeRows; }
        }

        public bool MergeRows
        {
            get { return mergeRows; }
            set { mergeRows = value; }
        }

        public bool MergeColumns
        {
            get { return mergeColumns; }
            set { mergeColumns = value; }
        }

        public bool Grayscale
        {
            get { return mGrayscale; }
            set { mGrayscale = value; }
        }

        public bool Inverted
        {
            get { return inverted; }
            set { inverted = value; }
        }

        public bool Spread
        {
            get { return spread; }
            set { spread = value; }
        }

        public bool Stacked
        {
            get { return stacked; }
            set { stacked = value; }
        }

        public double[,] ValuesX
        {
            get { return valuesX; }
            set { valuesX = value; }
        }

        public double[,] ValuesY
        {
            get { return valuesY; }
            set { valuesY = value; }
        }

        public string SaveToString()
        {
            return Poly.ObjectToBase64(this);
        }
        #endregion
    }
}
