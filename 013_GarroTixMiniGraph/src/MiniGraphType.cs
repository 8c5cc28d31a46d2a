namespace GarroTix.MiniGraph
{
    /// <summary>
    /// Kinds of mini graph, under the names the callers use; None is the zero value.
    /// </summary>
    public enum MiniGraphType
    {
        None,
        NA,
        Unknown,
        Numeric,
        Bar,
        Line,
        Area,
        Pie,
        Pin,
        Spline,
        Chart,
        Image,
        DataBar,
        Sparkline,
        FilledBar,
        SingleStackedRow,
        PlusMinus,
        IndicatorLine,
        FixedRange,
        Custom,
        CustomExtended,
        DATA_BAR,
        SPARK_LINE,
        number_bar,
        GRAPH_NUMERIC,
        GRAPH_BAR,
        GRAPH_LINE,
        GRAPH_AREA,
        GRAPH_DATABAR
    }
}
