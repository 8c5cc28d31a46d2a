/*
 * Wraps an IRule<T> as ExecutionRule inside the IObjekt hierarchy, and adds a get-only
 * TargetingRules, a single Putanja string and a Putanje array.
 */
namespace GarroTix.Orion.Objekti.Processing.Rules {
public interface IProcessingRule<T> : GarroTix.Orion.Objekti.IObjekt, GarroTix.Orion.Objekti.IOsnovniObjekt, GarroTix.Orion.Core.IParticle, GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID, GarroTix.Orion.Core.IPropertyChangedEventProvider, GarroTix.Orion.Objekti.IElementi {
    GarroTix.Orion.Objekti.Processing.Rules.Targeting.ITargetingRuleList TargetingRules { get;  }
    string Putanja { get; set;}
    string[] Putanje { get; set;}
    GarroTix.Orion.Processing.Rules.IRule<T> ExecutionRule { get; set;}
}
}
