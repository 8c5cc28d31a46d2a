namespace GarroTix.Orion.Q {
/// <summary>
/// OmParticleProcessor provides method to process particles. Each user developed particle processor
/// component must implement this interface
/// </summary>
public interface IParticleProcessor : GarroTix.Orion.Extensions.IExtensionStatusProvider
{
	/// <summary>
	/// Performs actual processing of particles
	/// </summary>
	/// <param name="p">Particle being processed</param>
	/// <returns>Returns true if the particle was processed successfuly or false if
	/// the error occured during processing</returns>
	bool Process(GarroTix.Orion.Core.ISubParticle p);}
}
