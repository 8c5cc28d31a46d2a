namespace GarroTix.Orion.Core {
    /// <summary>
    /// Predstavlja generički objekt koji može obavljati neku akciju
    /// </summary>
    public interface IParticle : ISubParticle, IPropertyChangedEventProvider {
    }
}
