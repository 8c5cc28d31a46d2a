/*
 * Declares a read-write ILayout property for types that supply a layout.
 */
namespace GarroTix.Orion.Layout {
public interface ILayoutProvider {
    GarroTix.Orion.Layout.ILayout Layout { get; set;}
}
}
