/*
 * Declares a parameterless void Initialize, unlike IExtension's, which takes an IApplication and
 * returns bool.
 */
namespace GarroTix.Orion.Extensions {
public interface IInitializationProvider {
    void Initialize();
}
}
