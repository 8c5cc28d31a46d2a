/*
 * Root of a layout tree: it is itself an ILayoutElements list and also exposes five separate
 * regions, Top, Bottom, Left, Right and Content, plus MaxElements. Each ILayoutElement holds
 * further ILayoutElements, so the structure can nest to any depth.
 */
namespace GarroTix.Orion.Layout {
public interface ILayout : GarroTix.Orion.Layout.ILayoutElements, System.Collections.Generic.IList<GarroTix.Orion.Layout.ILayoutElement>, System.Collections.Generic.ICollection<GarroTix.Orion.Layout.ILayoutElement>, System.Collections.Generic.IEnumerable<GarroTix.Orion.Layout.ILayoutElement>, System.Collections.IEnumerable, GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID {
    int MaxElements { get; set;}
    GarroTix.Orion.Layout.ILayoutElements Top { get; set;}
    GarroTix.Orion.Layout.ILayoutElements Bottom { get; set;}
    GarroTix.Orion.Layout.ILayoutElements Left { get; set;}
    GarroTix.Orion.Layout.ILayoutElements Right { get; set;}
    GarroTix.Orion.Layout.ILayoutElements Content { get; set;}
}
}
