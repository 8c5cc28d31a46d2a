namespace GarroTix.Orion.Core {
	/// <summary>
	/// An object that knows how to carry out an action (see IExecutableProvider.Executable).
	/// </summary>
	public interface IExecutableObject : IExecuteProvider {
	}
}
