/*
 * IListQueue of ISubParticle that also reports an IExtensionState through GetStatus.
 */
namespace GarroTix.Orion.Q {
public interface ITaskList : GarroTix.Orion.Q.IListQueue<GarroTix.Orion.Core.ISubParticle> {
    GarroTix.Orion.Extensions.IExtensionState GetStatus();
}
}
