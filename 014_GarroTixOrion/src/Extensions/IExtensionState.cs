/*
 * Describes a status tree: States maps each string key to a list of child IExtensionState, and
 * AddState takes a subCategory with either field strings or a whole state.
 */
namespace GarroTix.Orion.Extensions {
public interface IExtensionState : GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID {
    void AddState(string subCategory, string category, string key, string caption, string description);
    void AddState(string subCategory, GarroTix.Orion.Extensions.IExtensionState e);
    string Category { get; set;}
    System.Collections.Generic.Dictionary<System.String,System.Collections.Generic.List<GarroTix.Orion.Extensions.IExtensionState>> States { get; set;}
}
}
