/*
 * Engine contract: Execute takes an IRuleList<T> and a marks list, while ExecuteRule takes one
 * IProcessingRule<T> and a target and returns bool.
 */
namespace GarroTix.Orion.Objekti.Processing.Engine {
public interface IProcessingEngine<T> {
    System.Type ImplementedRuleType { get; set;}
    void Execute();
    void Execute(GarroTix.Orion.Objekti.Processing.Rules.IRuleList<T> rules, System.Collections.IList marks);
    bool ExecuteRule(GarroTix.Orion.Objekti.Processing.Rules.IProcessingRule<T> r, object target);
}
}
