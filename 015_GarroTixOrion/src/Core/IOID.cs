namespace GarroTix.Orion.Core {
	/// <summary>
	/// IIdentificator se koristi za jedinstvenu identifikaciju objekta. Može se iskoristiti za
	/// sprege između više objekata. Sadrži polje Key koje služi za jedinstcarsku identifikaciju
	/// objekta.
	/// </summary>
	public interface IPID {
		/// <summary>
		/// PID implements these by Key, so two instances with the same Key are equal and hash
		/// alike.
		/// </summary>
		bool Equals(object obj);
		int GetHashCode();
		string Key { get; set; }
		string ToString();
	}

	/// <summary>
	/// IIdentificationProvider se može koristiti za predstavljanje šifre, oznake ili
	/// drugog podataka koji nosi funkciju identifikacije objekta.
	/// </summary>
	public interface IOID {
		/// <summary>
		/// Lista uses this for the list's own identity, not for finding items.
		/// </summary>
		IPID Identification { get; set; }
	}
}
