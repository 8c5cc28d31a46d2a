/*
 * Extends IRule<T> with a read-write Style string.
 */
namespace GarroTix.Orion.Processing.Rules.Formating {
public interface IFormatingRule<T> : GarroTix.Orion.Processing.Rules.IRule<T> {
    string Style { get; set;}
}
}
