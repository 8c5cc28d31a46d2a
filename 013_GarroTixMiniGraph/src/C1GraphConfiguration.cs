using System;

namespace GarroTix.MiniGraph
{
    /// <summary>
    /// Configuration of a chart mini graph; the key names the kind it was made for.
    /// </summary>
    [Serializable]
    public class C1GraphConfiguration : MiniGraphConfigurationBase
    {
        public C1GraphConfiguration(string key)
        {
            this.key = key;
        }
    }
}
