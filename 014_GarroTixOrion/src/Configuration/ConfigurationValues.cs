using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace GarroTix.Orion.Configuration {
/// <summary>
/// The key/value pairs of an IGenericConfiguration.
/// </summary>
[Serializable]
public class ConfigurationValues : Dictionary<string, object> {
    public ConfigurationValues() { }
    protected ConfigurationValues(SerializationInfo info, StreamingContext context) : base(info, context) { }
}
}
