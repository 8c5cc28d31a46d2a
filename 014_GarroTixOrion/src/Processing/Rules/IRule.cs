/*
 * Rule over T: Execute(T) returns T, while the parameterless Execute returns a string.
 */
namespace GarroTix.Orion.Processing.Rules {
public interface IRule<T> {
    T Execute(T input);
    T Condition { get; set;}
    string Execute();
}
}
