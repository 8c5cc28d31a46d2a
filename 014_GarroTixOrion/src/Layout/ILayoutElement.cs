/*
 * One layout node with a Name, a Size, a Percents flag and nested Elements of its own.
 */
namespace GarroTix.Orion.Layout {
public interface ILayoutElement : GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID {
    string Name { get; set;}
    int Size { get; set;}
    bool Percents { get; set;}
    GarroTix.Orion.Layout.ILayoutElements Elements { get; set;}
}
}
