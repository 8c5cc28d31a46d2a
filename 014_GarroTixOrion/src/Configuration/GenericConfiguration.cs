using System;
using System.Collections.Generic;
using GarroTix.Orion.Core;

namespace GarroTix.Orion.Configuration {
/// <summary>
/// Key/value settings that documents keep Base64-encoded (Poly.ObjectToBase64) in their
/// ExtendedConfiguration element. A missing key reads as default(T); a stored value of another
/// type throws InvalidCastException at GetValue.
/// </summary>
[Serializable]
public class GenericConfiguration : Particle, IGenericConfiguration {
    private ConfigurationValues values = new ConfigurationValues();

    public ConfigurationValues Values {
        get { return values; }
        set { values = value; OnPropertyChanged("Values"); }
    }

    public T GetValue<T>(string key) {
        object value;
        if (values.TryGetValue(key, out value) && value != null)
            return (T)value;
        return default(T);
    }

    public void SetValue(string key, object value) {
        values[key] = value;
        OnPropertyChanged(key);
    }

    public void CopyValues(Dictionary<string, object> destination) {
        foreach (KeyValuePair<string, object> pair in values)
            destination[pair.Key] = pair.Value;
    }
}
}
