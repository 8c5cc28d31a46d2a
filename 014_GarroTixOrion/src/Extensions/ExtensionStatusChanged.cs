/*
 * Handler type for IExtensionStatusChanged.StatusChanged, receiving the new IExtensionState.
 */
namespace GarroTix.Orion.Extensions {
public delegate void ExtensionStatusChanged(GarroTix.Orion.Extensions.IExtensionState newStatus);
}
