using System;

namespace GarroTix.Orion.Baza {
/// <summary>
/// Identifies the current record of an IDataOperations; equal by Key like PID.
/// </summary>
[Serializable]
public class RecordIdentification : GarroTix.Orion.Core.PID {
    public RecordIdentification() { }
    public RecordIdentification(object id) : base(id) { }
}
}
