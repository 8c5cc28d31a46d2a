using System.Collections.Generic;

namespace GarroTix.MiniGraph
{
    /// <summary>
    /// Definition of one mini graph (type, merge flags, values and the saved chart) as the
    /// measures keep it; MiniGraphConfigurationBase implements it.
    /// </summary>
    public interface IMiniGraphConfiguration
    {
        T GetValue<T>(string key);
        void SetValue(string key, object value);
        void CopyValues(Dictionary<string, object> destination);
        Dictionary<string, object> ConfigurationValues { get; set; }
        string Key { get; set; }
        string SavedGraph { get; set; }
        List<RowCol> Coordinates { get; set; }
        MiniGraphType MiniGraphType { get; set; }
        bool MergeRowsAndColumns { get; }
        bool MergeRows { get; set; }
        bool MergeColumns { get; set; }
        bool Grayscale { get; set; }
        bool Inverted { get; set; }
        bool Spread { get; set; }
        bool Stacked { get; set; }
        double[,] ValuesX { get; set; }
        double[,] ValuesY { get; set; }
        string SaveToString();
    }
}
