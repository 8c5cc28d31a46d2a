/*
 * Declares a read-write CommandStatus value, inherited by IExecutableCommand.
 */
namespace GarroTix.Orion.Extensions {
public interface IExecutableCommandStatus {
    GarroTix.Orion.Extensions.CommandStatus Status { get; set;}
}
}
