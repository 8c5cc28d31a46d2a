/*
 * Declares a StatusChanged event of the ExtensionStatusChanged delegate type.
 */
namespace GarroTix.Orion.Extensions {
public interface IExtensionStatusChanged {
    event GarroTix.Orion.Extensions.ExtensionStatusChanged StatusChanged;
}
}
