using System.ComponentModel;

namespace GarroTix.Orion.Core {
    /// <summary>
    /// IIdentificationProvider se može koristiti za predstavljanje šifre, oznake ili
    /// drugog podataka koji nosi funkciju identifikacije objekta.
    /// </summary>
    public interface ISubParticle : IOID {
        /// <summary>
        /// Key is a readable code; the unique identity is Identification, inherited from IOID.
        /// </summary>
        string Key { get; set; }
        string Caption { get; set; }
        string Description { get; set; }
    }
}
