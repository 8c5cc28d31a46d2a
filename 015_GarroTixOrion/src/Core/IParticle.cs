namespace GarroTix.Orion.Core {
    /// <summary>
    /// Predstavlja generički objekt koji može obavljati neku akciju
    /// </summary>
    public interface IParticle : ISubParticle, IPropertyChangedEventProvider {
        /// <summary>
        /// Brings the particle's window to the front; the main form implements it.
        /// </summary>
        void FocusEnsure();
    }
}
