/*
 * An identifier that keeps its value as a string key made from any object's ToString, compares and
 * hashes by that key, and converts to and from string and int.
 */
using System;

namespace GarroTix.Orion.Core {
	//int ili string
	[Serializable]
	public class PID : IPID {
        public static PID Empty = Any();
        private string key;
		public PID() { }
		public PID(object id) {
			if (id is string) {
				key = (string)id;
			}
			else
				key = id.ToString();
		}
	#region IPID Members
		public string Key { 
			get { return key; }
			set { key = value; }
		}
	#endregion

		public override string ToString() {
			return key;
		}

		/// <summary>
		/// Parses the key, so a GUID key as made by NewPID throws FormatException, while a key of
		/// "42" gives 42.
		/// </summary>
		public static implicit operator int(PID oid) {
			return Convert.ToInt32(oid.Key);
		}

		public static implicit operator string(PID id) {
			return id.Key;
		}

		public static implicit operator PID(string id) {
			return new PID(id);
		}

		public override bool Equals(object obj) {
			if (obj is PID)
				return key.Equals(((PID)obj).Key);
			else
				return base.Equals(obj);
		}

		public override int GetHashCode() {
			return key.GetHashCode();
		}

		public static PID Any() {
			return new PID(Guid.Empty);
		}

		public static IPID NewPID() {
			return new PID(Guid.NewGuid());
		}
	}
}
