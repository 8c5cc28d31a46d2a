// Stand-in for the missing docking library GarroTix.DockingManager: the enums, delegate and
// interface the program's code names, with only the values it uses.
using System;

namespace GarroTix.DockingManager
{
    /// <summary>Where a content is shown. Hidden is also the state of a content not shown yet.
    /// The auto-hide states simply dock on their edge; AutoHide, Dockable and Floating dock where
    /// the content's ShowHint says; Hide hides.</summary>
    public enum DockState
    {
        Hidden, Document, DockLeft, DockRight, DockTop, DockBottom,
        DockLeftAutoHide, DockRightAutoHide, DockTopAutoHide, DockBottomAutoHide,
        AutoHide, Dockable, Floating, Hide
    }

    /// <summary>The states a content allows.</summary>
    [Flags]
    public enum DockAreas
    {
        Float = 1, DockLeft = 2, DockRight = 4, DockTop = 8, DockBottom = 16, Document = 32
    }

    /// <summary>Documents are always tabbed in a document pane.</summary>
    public enum DocumentStyle { DockingWindow }

    /// <summary>Kept for the designer; the stand-in draws with the system colours.</summary>
    public enum Skins { Office2003 }

    /// <summary>Where Show(pane, alignment, proportion) puts the new pane beside the given one.</summary>
    public enum DockAlignment { Bottom }

    /// <summary>Turns a persist string saved in a layout file back into a content.</summary>
    public delegate IDockContent DeserializeDockContent(string persistString);

    public interface IDockContent
    {
        DockContentHandler DockHandler { get; }
    }
}
