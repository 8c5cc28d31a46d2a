/*
 * A list of IParametar entries with an optional input type, and shortcuts that wrap a name, or a
 * name and a value, in a new Parametar.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using GarroTix.Orion.Core;

namespace GarroTix.Orion.Objekti {
    [Serializable]
    public class Parametri : Lista<IParametar>, IParametri {
		private Type tipUnosa;
		
		public Parametri()
			: base() {
		}

		/// <summary>
		/// The base list constructor still runs and builds the property cache; TipUnosa is null
		/// only with the parameterless form.
		/// </summary>
		public Parametri(Type tipUnosa) {
			this.tipUnosa = tipUnosa;
		}
	#region IParametri Members
		public Type TipUnosa {
			get { return tipUnosa; }
			set { tipUnosa = value; }
		}

		public void Add(IList l) {
			foreach (IParametar p in l)
				Add(p);
		}

		public void Add(string naziv) {
			Add(new Parametar(naziv));
		}

		public void Add(string naziv, Object vrijednost) {
			Add(new Parametar(naziv, vrijednost));
		}
	#endregion
	}
}
