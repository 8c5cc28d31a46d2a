namespace GarroTix.Orion.Objekti.Processing.Rules.Targeting {
/// <summary>
/// The rules that decide where a processing rule applies (IProcessingRule.TargetingRules).
/// </summary>
public interface ITargetingRuleList : GarroTix.Orion.Objekti.ILista {
}
}
