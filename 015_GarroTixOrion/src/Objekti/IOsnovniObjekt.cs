/*
 * Requires an ID of type OID beside the inherited Identification.
 */
using GarroTix.Orion.Core;

namespace GarroTix.Orion.Objekti {
	public interface IOsnovniObjekt : IOID {
		OID ID { get; set; }
	}
}
