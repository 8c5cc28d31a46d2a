/*
 * Handler type taking a sender object and an IExecutableCommand.
 */
namespace GarroTix.Orion.Extensions {
public delegate void OnExecutionRequestedDelegate(object sender, GarroTix.Orion.Extensions.IExecutableCommand command);
}
