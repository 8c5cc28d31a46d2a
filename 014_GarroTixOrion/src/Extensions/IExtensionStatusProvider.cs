/*
 * Declares GetStatus, which returns an IExtensionState; IParticleProcessor inherits it.
 */
namespace GarroTix.Orion.Extensions {
public interface IExtensionStatusProvider {
    GarroTix.Orion.Extensions.IExtensionState GetStatus();
}
}
