/*
 * Bindable particle list of IExecutableCommand whose AllStatuses takes one CommandStatus and
 * returns a bool.
 */
namespace GarroTix.Orion.Extensions {
public interface IExecutableCommands : GarroTix.Orion.Core.IParticleList<GarroTix.Orion.Extensions.IExecutableCommand>, GarroTix.Orion.Core.IParticleList, System.ComponentModel.ITypedList, System.ComponentModel.IBindingList, System.Collections.IList, System.Collections.ICollection, System.Collections.IEnumerable, GarroTix.Orion.Core.IOID {
    bool AllStatuses(GarroTix.Orion.Extensions.CommandStatus s);
}
}
