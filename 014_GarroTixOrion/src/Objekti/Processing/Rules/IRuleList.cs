/*
 * Bindable ILista of IProcessingRule<T> that is also an ILocation. Its get-only TargetingRules has
 * the same ITargetingRuleList type that each contained rule exposes, so targeting rules exist at
 * both list and rule level.
 */
namespace GarroTix.Orion.Objekti.Processing.Rules {
public interface IRuleList<T> : GarroTix.Orion.Objekti.ILista<GarroTix.Orion.Objekti.Processing.Rules.IProcessingRule<T>>, GarroTix.Orion.Core.IParticleList<IProcessingRule<T>>, GarroTix.Orion.Objekti.ILista, GarroTix.Orion.Core.IParticleList, System.ComponentModel.ITypedList, System.ComponentModel.IBindingList, System.Collections.IList, System.Collections.ICollection, System.Collections.IEnumerable, GarroTix.Orion.Core.IOID, GarroTix.Orion.Objekti.ILocation {
    GarroTix.Orion.Objekti.Processing.Rules.Targeting.ITargetingRuleList TargetingRules { get;  }
}
}
