/*
 * Combines particle identity, a CommandStatus and a Target with an Execute method that takes and
 * returns untyped objects.
 */
namespace GarroTix.Orion.Extensions {
public interface IExecutableCommand : GarroTix.Orion.Core.IParticle, GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID, GarroTix.Orion.Core.IPropertyChangedEventProvider, GarroTix.Orion.Extensions.IExecutableCommandStatus, GarroTix.Orion.Extensions.ICommandTarget {
    object Execute(object args);
}
}
