/*
 * Indexed list of ILayoutElement with a MaxCount and a Direction taken from LayoutOrientationEnum,
 * which has only Vertical and Horizontal.
 */
namespace GarroTix.Orion.Layout {
public interface ILayoutElements : System.Collections.Generic.IList<GarroTix.Orion.Layout.ILayoutElement>, System.Collections.Generic.ICollection<GarroTix.Orion.Layout.ILayoutElement>, System.Collections.Generic.IEnumerable<GarroTix.Orion.Layout.ILayoutElement>, System.Collections.IEnumerable, GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID {
    int MaxCount { get; set;}
    GarroTix.Orion.Layout.LayoutOrientationEnum Direction { get; set;}
}
}
