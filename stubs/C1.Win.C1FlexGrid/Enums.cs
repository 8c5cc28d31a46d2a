// Stand-in for the ComponentOne grid: the enumerations its callers use.
using System;

namespace C1.Win.C1FlexGrid
{
    public enum AggregateEnum { None, Clear, Sum, Percent, Count, Average, Max, Min, Std, Var }
    public enum AllowDraggingEnum { None, Columns, Rows, Both }
    public enum AllowFreezingEnum { None, Columns, Rows, Both }
    public enum AllowMergingEnum { None, Free, RestrictRows, RestrictCols, RestrictAll, Fixed, FixedOnly, Spill, Nodes, Custom }
    public enum AllowResizingEnum { None, Columns, Rows, Both }
    public enum AllowSortingEnum { None, SingleColumn, MultiColumn, Free }
    public enum AutoSearchEnum { None, FromTop, FromCursor }
    [Flags] public enum AutoSizeFlags { None = 0, IgnoreHidden = 1, IgnoreMerged = 2 }
    public enum BorderDirEnum { Both, Horizontal, Vertical }
    public enum BorderStyleEnum { None, Flat, Double, Raised, Inset, Groove, Fillet, Dotted }
    /// <summary>
    /// The library declares ClearFlags as public, so callers outside its assembly can pass it to
    /// Clear; this stub makes it internal.
    /// </summary>
    [Flags] internal enum ClearFlags { Content = 1, Style = 2, UserData = 4, All = 7 }
    public enum ClipboardCopyModeEnum { None, DataOnly, DataAndColumnHeaders, DataAndRowHeaders, DataAndAllHeaders, ExcludeHidden }
    [Flags] public enum DrawCellFlags { Background = 1, Border = 2, Content = 4, All = 7 }
    public enum DrawModeEnum { Normal, OwnerDraw }
    public enum DropModeEnum { None, Manual }
    [Flags] public enum EditFlags { None = 0, AutoSearch = 1, CycleOnDoubleClick = 2 }
    public enum FocusRectEnum { None, Light, Heavy, Solid, Inset, Raised }
    public enum HighLightEnum { Never, Always, WithFocus }
    public enum ImageAlignEnum { LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom, RightTop, RightCenter, RightBottom, Scale, Stretch, Tile, Hide, TileStretch }
    public enum SelectionModeEnum { Default, Cell, CellRange, Row, RowRange, Column, ColumnRange, ListBox }
    public enum ShowSortPositionEnum { None, Auto }
    public enum ShowThemedHeadersEnum { None, Rows, Columns, Both }
    [Flags] public enum SortFlags { None = 0, Ascending = 1, Descending = 2, AsDisplayed = 4, IgnoreCase = 8, UseColSort = 16 }
    [Flags] public enum StyleElementFlags { None = 0, Font = 1, BackColor = 2, ForeColor = 4, Margins = 8, Border = 16, TextAlign = 32, TextEffect = 64, ImageAlign = 128, ImageSpacing = 256, Trimming = 512, WordWrap = 1024, Display = 2048, Format = 4096, EditMask = 8192, ComboList = 16384, ImageMap = 32768, DataType = 65536, TextDirection = 131072, UserData = 262144, All = 524287 }
    public enum SubtotalPositionEnum { AboveData, BelowData }
    public enum TextAlignEnum { LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom, RightTop, RightCenter, RightBottom, GeneralTop, GeneralCenter, GeneralBottom }
    public enum TextDirectionEnum { Normal, Up, Down }
    public enum TextEffectEnum { Flat, Raised, Inset }
    [Flags] public enum TreeStyleFlags { None = 0, Lines = 1, Symbols = 2, ButtonBar = 4, Leaf = 8, Simple = 3, Complete = 11 }
    public enum VisualStyle { Custom, System, Office2007Blue, Office2007Silver, Office2007Black, Office2010Blue, Office2010Silver, Office2010Black, Windows7 }
    // Print settings read by the printable grid's PrintInfo.
    public enum FillEmptyEnum { None, ExtendLastCol, ExtendAll }
    public enum PageBreaksEnum { None, OnRows, OnColumns, OnRowsAndColumns }
    public enum WrapTextEnum { NoWrap, Wrap, WordWrap }
}

namespace C1.Win.C1FlexGrid.Util.BaseControls
{
    public enum BorderStyleEnum { None, FixedSingle, Fixed3D, Light3D, XpThemes }
}
