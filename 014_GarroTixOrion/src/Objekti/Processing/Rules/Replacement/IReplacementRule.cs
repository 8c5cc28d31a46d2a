/*
 * Extends IRule<T> with a read-write Replacement of the same type T.
 */
namespace GarroTix.Orion.Objekti.Processing.Rules.Replacement {
public interface IReplacementRule<T> : GarroTix.Orion.Processing.Rules.IRule<T> {
    T Replacement { get; set;}
}
}
