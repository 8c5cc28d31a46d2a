using System;
using GarroTix.Orion.Objekti;

namespace GarroTix.Orion.Applications {
/// <summary>
/// The settings store of an application (IApplication.Configuration).
/// </summary>
public interface IApplicationConfiguration : GarroTix.Orion.Configuration.IGenericConfiguration {
}

/// <summary>
/// The extensions an application hosts (IApplication.Extensions).
/// </summary>
[Serializable]
public class ApplicationExtensions : Lista<GarroTix.Orion.Extensions.IExtension> {
}

/// <summary>
/// The database connections an application knows (IApplication.Connections).
/// </summary>
[Serializable]
public class DataSources : Lista<GarroTix.Orion.Baza.IKonekcija> {
}
}
