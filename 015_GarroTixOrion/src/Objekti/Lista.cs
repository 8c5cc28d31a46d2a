using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using GarroTix.Orion.Core;

namespace GarroTix.Orion.Objekti {
	/// <summary>
	/// ovo bi trebalo da bude nasljednica clase Array za delegate
	/// </summary>
    [Serializable]
    public class Lista<T> : BindingList<T>, ILista<T> {

		#region Property Descriptor stuff

		/// <summary>
		/// Not serialized, so after deserialization, which runs no constructor, this is null until
		/// GetPropertyDescriptionSafe or GetItemProperties rebuilds it.
		/// </summary>
		[NonSerialized]
		private PropertyDescriptorCollection properties;
		/// <summary>
		/// Restituisce la propertydescriptor con il nome passato
		/// Il metodo si assicura che le properties siano precedentemente
		/// state inizializzate
		/// </summary>
		private PropertyDescriptor GetPropertyDescriptionSafe(string propName) {
			if (properties == null || properties.Count == 0)
				InitProps();
			return properties[propName];
		}
		/// <summary>
		/// Inizializza le properties
		/// </summary>
		private void InitProps() {
			Type t = typeof(T);
			properties = TypeDescriptor.GetProperties(t, new Attribute[] { new BrowsableAttribute(true) })
							.Sort();
		}
		#endregion

		private IPID id = PID.NewPID();
		public Lista() : base() {
			InitProps();
		}
		/// <summary>
		/// Every item is cast to T; an item of another type stops the fill with
		/// InvalidCastException, and the items before it stay added.
		/// </summary>
		public Lista(IEnumerator e) : this() {
			while (e.MoveNext())
				this.Add((T)e.Current);
		}
		public Lista(IList elementi) : this() {
			foreach (T element in elementi)
				this.Add(element);
		}

		#region Identity
		public IPID Identification  {
			get { return id; }
			set { id = value; }
		}
		#endregion

		#region IPIDList Members

		public bool Contains(IPID o) {
			return (GetByOID(o) != null);
		}

		#endregion

		#region Find Member
		/// <summary>
		/// T must have a browsable Oznaka property. The getter returns the first item whose Oznaka
		/// equals the key, or default(T), which is null for reference types, when none does.
		/// </summary>
		public T this[string oznaka] {
			get {
				T result = default(T);
				PropertyDescriptor prop = GetPropertyDescriptionSafe("Oznaka");
				int position = FindCore(prop, oznaka);
				if (position > -1)
					result = this[position];
				return result;
			}
			set {
				PropertyDescriptor prop = GetPropertyDescriptionSafe("Oznaka");
				int position = FindCore(prop, oznaka);
				// Setting an Oznaka that no item has appends value; otherwise the first matching
				// item is replaced in place, so a list holding A and B, with Oznaka "B" set to C,
				// becomes A, C.
				if (position < 0) {
					this.Add(value);
				}
				else
					this[FindCore(prop, oznaka)] = value;
			}
		}

		public T this[IPID id] {
			get { return GetByOID(id); }
		}

		/// <summary>
		/// Override della FindCore
		/// Eseguo ricerca nella lista e ritorno il valore della prima occorrenza
		/// </summary>
		protected override int FindCore(System.ComponentModel.PropertyDescriptor prop, object key) {
			for (int i = 0; i < this.Count; i++) {
				// The item's value is compared with its own Equals, so items must not have a null
				// value here, and a string key matches only an exactly equal string.
				if (prop.GetValue(this[i]).Equals(key)) {
					return i;
				}
			}
			return -1; // Non trovato
		}
		#endregion Find Member

		#region ITypedList Members

		public PropertyDescriptorCollection GetItemProperties(PropertyDescriptor[] listAccessors) {
			PropertyDescriptorCollection props = null;
			// Null accessors ask for T's own properties; otherwise only the first accessor counts,
			// and ListaHelpers describes its property type.
			if (null == listAccessors) {
				if (properties == null)
					InitProps();
				props = properties;
			}
			else {
				props = ListaHelpers.GetListItemProperties(listAccessors[0].PropertyType);
			}
			return props;
		}

		public string GetListName(PropertyDescriptor[] listAccessors) {
			return typeof(T).Name;
		}

		#endregion

		#region IList

		public T GetByOID(IPID id) {
			// Each item is treated as IOsnovniObjekt; the first item whose ID matches is returned,
			// and default(T) means no item matched.
			foreach (IOsnovniObjekt o in this)
				if (o.ID == id)
					return (T)o;
			return default(T);
		}

		public void Remove(IPID id) {
			T o = GetByOID(id);
			// When no item matches, default(T) is passed, and for reference types nothing is
			// removed.
			base.Remove(o);
		}
		#endregion IList
		public void AddRange(IEnumerable e) {
			AddRange(e.GetEnumerator());
		}
		public void AddRange(IEnumerator e) {
			while (e.MoveNext())
				this.Add((T)e.Current);
		}
		/// <summary>
		/// Collects into a new list, so later changes to this list do not affect the result;
		/// matching uses is, so subtypes and implementers of Tip are included.
		/// </summary>
		public IEnumerable Get<Tip>() {
			List<Object> elementi = new List<Object>();
			foreach (Object o in this) {
				if (o is Tip)
					elementi.Add(o);
			}
			return elementi;
		}
		/// <summary>
		/// Ricerca ritornando sia oggetti del Tip, che oggetti contenitori
		/// </summary>
		public IEnumerable GetRecursive(Type Tip) {
			Lista<IOsnovniObjekt> l = new Lista<IOsnovniObjekt>();
			foreach (IOsnovniObjekt o in this) {
				// Unlike Get<Tip>, this matches the exact runtime type, so subclasses of Tip are
				// not returned. An item that matches and is also a container is both added and
				// searched.
				if (o.GetType() == Tip)
					l.Add(o);
				// An item that is an ILista is searched only as a list; its Elementi are searched
				// only when it is not one.
				if (o is ILista)
					l.AddRange(GetRecursive(Tip, (ILista)o));
				else if (o is IElementi)
					l.AddRange(GetRecursive(Tip, ((IElementi)o).Elementi));
			}
			return l;
		}

		/// <summary>
		/// Applies the same rule one level down; nothing tracks visited items, so the nesting must
		/// not loop back on itself.
		/// </summary>
		private Lista<IOsnovniObjekt> GetRecursive(Type Tip, ILista l) {
			Lista<IOsnovniObjekt> lx = new Lista<IOsnovniObjekt>();
			foreach (IOsnovniObjekt o in l) {
				if (o.GetType() == Tip)
					lx.Add(o);
				if (o is ILista)
					lx.AddRange(GetRecursive(Tip, (ILista)o));
				else if (o is IElementi)
					lx.AddRange(GetRecursive(Tip, ((IElementi)o).Elementi));
			}
			return lx;
		}
		/// <summary>
		/// Ricerca ritornando sia oggetti del Tip, che oggetti contenitori
		/// </summary>
		public IEnumerable GetRecursive<Tip>() {
			Lista<Tip> l = new Lista<Tip>();
			foreach (Object o in this) {
				if (o is Tip)
					l.Add((Tip)o);
				if (o is ILista)
					l.AddRange(GetRecursive<Tip>((ILista)o));
				else if (o is IElementi)
					l.AddRange(GetRecursive<Tip>(((IElementi)o).Elementi));
			}
			return l;
		}

		private Lista<Tip> GetRecursive<Tip>(ILista l) {
			Lista<Tip> lx = new Lista<Tip>();
			foreach (Object o in l) {
				if (o is Tip)
					lx.Add((Tip)o);
				if (o is ILista)
					lx.AddRange(GetRecursive<Tip>((ILista)o));
				else if (o is IElementi)
					lx.AddRange(GetRecursive<Tip>(((IElementi)o).Elementi));
			}
			return lx;
		}
		/// <summary>
		/// Add If Missing
		/// </summary>
		public void AddMissing(IEnumerator e) {
			while (e.MoveNext()) {
				IOsnovniObjekt o = (IOsnovniObjekt)e.Current;
				// Contains sees items added earlier in this same call, so an ID that appears twice
				// in e is added only once.
				if (!Contains(o.ID))
					this.Add((T)o);
			}
		}
	}
	/// <summary>
	/// Klasa koja predstavlja parametre pretrage. Gleda se uvjet I
	/// </summary>
    [Serializable]
    public class ParametriPretrage<T> : Lista<T> {
		public ParametriPretrage() : base() { }
		public ParametriPretrage(IEnumerator e) : base(e) { }

		public Type TipObjekta {
			get {
				// Items must be IParametarPretrage; the value of the first PremaTipu entry is
				// returned as the object type, or null when no entry has that condition.
				foreach (IParametarPretrage p in this)
					if (p.Uvjet == UvjetKomparacije.PremaTipu)
						return (Type)p.Vrijednost;
				return null;
			}
		}

		public override string ToString() {
			if (this.Count < 1)
				return "Nema parametara pretrage.";
			string result = "";
			foreach (IParametarPretrage p in this)
				result += string.Format("{0}\r\n", p);
			// Each parameter is followed by a carriage return and line feed, and the final pair is
			// cut, so parameters a and b give a, line break, b.
			return result.Substring(0, result.Length - 2);
		}

		public static implicit operator ParametriPretrage<T>(string val) {
			return new ParametriPretrage<T>();
		}

		public static implicit operator string(ParametriPretrage<T> val) {
			return "";
		}
	}
    [Serializable]
    public class ParametriPretrage : ParametriPretrage<ParametarPretrage> {
		public ParametriPretrage() : base() { }
		public ParametriPretrage(Type t) {
			Add(t);
		}
		public ParametriPretrage(ParametarPretrage p) {
			Add(p);
		}
		public void Add(string putanja, UvjetKomparacije uvjet, Object vrijednost) {
			Add(new ParametarPretrage(putanja, uvjet, vrijednost));
		}
		public void Add(Type t) {
			Add(new ParametarPretrage(t));
		}
		public virtual void I(string putanja, UvjetKomparacije uvjet, Object vrijednost) {
			Add(new ParametarPretrage(putanja, uvjet, vrijednost));
		}
		/// <summary>
		/// Ili only sets the entry's Ili flag; combining the entries is left to the code that reads
		/// the list.
		/// </summary>
		public virtual void Ili(string putanja, UvjetKomparacije uvjet, Object vrijednost) {
			Add(new ParametarPretrage(true, putanja, uvjet, vrijednost));
		}
	}
    [Serializable]
    public class ParametarPretrage : Objekt, IParametarPretrage {
		public ParametarPretrage() {
		}
		public ParametarPretrage(Type type) {
			uvjet = UvjetKomparacije.PremaTipu;
			vrijednost = type;
		}
		public ParametarPretrage(string putanja, UvjetKomparacije uvjet, object vrijednost) {
			Putanja = putanja;
			this.uvjet = uvjet;
			this.vrijednost = vrijednost;
			this.ili = false;
		}
		public ParametarPretrage(bool ili, string putanja, UvjetKomparacije uvjet, object vrijednost) {
			Putanja = putanja;
			this.uvjet = uvjet;
			this.vrijednost = vrijednost;
			this.ili = ili;
		}

		private string[] putanje;
		/// <summary>
		/// The path is stored split on dots and rejoined on read, so "Firma.Naziv" is kept as two
		/// parts and reads back unchanged. Parts set through Putanje are joined the same way, and
		/// an empty array reads as an empty string.
		/// </summary>
		public string Putanja {
			get {
				if (putanje == null)
					return null;
				if (putanje.Length == 1)
					return putanje[0];
				string result = "";
				foreach (string p in putanje)
					result += string.Format(".{0}", p);
				return result.Length > 0 ? result.Substring(1) : result;
			}
			set {
				if (value == null)
					putanje = null;
				else
					putanje = value.Split('.');
			}
		}
		public string[] Putanje {
			get { return putanje; }
			set { putanje = value; }
		}

		private UvjetKomparacije uvjet = UvjetKomparacije.Jednako;
		public UvjetKomparacije Uvjet {
			get { return uvjet; }
			set { uvjet = value; }
		}

		private object vrijednost = null;
		/// <summary>
		/// Vrijednost polja
		/// </summary>
		public virtual object Vrijednost {
			get { return vrijednost; }
			set { vrijednost = value; }
		}
		
		private bool ili = false;
		public bool Ili {
			get { return ili; }
			set { ili = value; }
		}
		public override string ToString() {
			return string.Format("putanja: {0}; uvjet: {1}; vrijednost: {2}", Putanja, uvjet, vrijednost == null ? "null" : vrijednost);
		}
	}
    [Serializable]
    public class ParametarIzvoraPodataka : Parametar {
        public ParametarIzvoraPodataka() : base() { }
        public ParametarIzvoraPodataka(string naziv) : base(naziv) { }
        public ParametarIzvoraPodataka(String naziv, Object vrijednost) : base(naziv, vrijednost) { }
        public ParametarIzvoraPodataka(IParametri serializationContent, String naziv, Object vrijednost) : base(serializationContent, naziv, vrijednost) { }
    }
}		
