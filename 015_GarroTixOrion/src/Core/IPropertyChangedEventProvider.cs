using System.ComponentModel;

namespace GarroTix.Orion.Core {
    /// <summary>
    /// Pruža PropertyChanged događaj primjerku.
    /// </summary>
    public interface IPropertyChangedEventProvider {
        /// <summary>
        /// Particle implements this with its own add and remove, so subscribers that cannot be
        /// serialized are kept out of serialized state.
        /// </summary>
        event PropertyChangedEventHandler PropertyChanged;
    }
}
