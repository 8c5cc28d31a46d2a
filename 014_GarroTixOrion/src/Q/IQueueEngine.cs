/*
 * Worker holding three IParticleQueue stages, QueueIn, QueueForProcessing and QueueOut, with Start
 * and Stop. ResetShutdownFlag pairs with CheckShutdownFlag, which takes ms and exitContext.
 */
namespace GarroTix.Orion.Q {
public interface IQueueEngine : GarroTix.Orion.Q.IWorker, GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID {
    GarroTix.Orion.Extensions.IExtensionState GetStatus();
    GarroTix.Orion.Q.IParticleQueue QueueIn { get; set;}
    GarroTix.Orion.Q.IParticleQueue QueueForProcessing { get; set;}
    GarroTix.Orion.Q.IParticleQueue QueueOut { get; set;}
    void Start();
    void Stop() ;
    void ResetShutdownFlag();
    bool CheckShutdownFlag(int ms, bool exitContext);
    string ToString();
}
}
