/*
 * Declares a read-write untyped Target, inherited by IExecutableCommand.
 */
namespace GarroTix.Orion.Extensions {
public interface ICommandTarget {
    object Target { get; set;}
}
}
