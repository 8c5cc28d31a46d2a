using GarroTix.Orion.Core;

namespace GarroTix.Orion.Objekti {
	/// <summary>
	/// The list contract of the Objekti layer: the particle list of the core, which Lista implements.
	/// GetRecursive descends into any item that is an ILista.
	/// </summary>
	public interface ILista : IParticleList {
	}

	public interface ILista<T> : IParticleList<T>, ILista {
	}

	/// <summary>
	/// The list of an object's own elements (see IElementi).
	/// </summary>
	public interface IElementiObjekta : ILista<IElement> {
	}
}
