using System;

namespace GarroTix.Orion.Core {
	/// <summary>
	/// The identity of an Objekti object (IOsnovniObjekt.ID). Like PID it is equal by Key, and ==
	/// against any IPID compares Keys too, so Lista finds an item by an equal ID that is not the
	/// same instance.
	/// </summary>
	[Serializable]
	public class OID : PID {
		public OID() { }
		public OID(object id) : base(id) { }

		public static bool operator ==(OID a, IPID b) {
			if (ReferenceEquals(a, null) || ReferenceEquals(b, null))
				return ReferenceEquals(a, null) && ReferenceEquals(b, null);
			return a.Key == b.Key;
		}

		public static bool operator !=(OID a, IPID b) {
			return !(a == b);
		}

		public override bool Equals(object obj) {
			return base.Equals(obj);
		}

		public override int GetHashCode() {
			return base.GetHashCode();
		}
	}
}
