/*
 * Extension contract: Initialize receives the IApplication and returns a bool, Commands holds its
 * IExecutableCommands, and AutoInit and Quit complete it.
 */
namespace GarroTix.Orion.Extensions {
public interface IExtension : GarroTix.Orion.Core.IParticle, GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID, GarroTix.Orion.Core.IPropertyChangedEventProvider {
    void Quit();
    bool Initialize(GarroTix.Orion.Applications.IApplication app);
    bool AutoInit { get; set;}
    GarroTix.Orion.Extensions.IExecutableCommands Commands { get; set;}
}
}
