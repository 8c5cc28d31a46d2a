/*
 * Particle queue that is also an IWorker, with Start, Stop, Flush and Clear. RegisterListener
 * returns a ManualResetEvent for one IPID, Dequeue can pick by IPID, and Enqueue has an overload
 * that takes an int delay.
 */
namespace GarroTix.Orion.Q {
public interface IParticleQueue : GarroTix.Orion.Q.IWorker, GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID {
    GarroTix.Orion.Extensions.IExtensionState GetStatus();
    System.Threading.ManualResetEvent RegisterListener(GarroTix.Orion.Core.IPID particleID);
    int Count { get;}
    GarroTix.Orion.Core.ISubParticle Dequeue(GarroTix.Orion.Core.IPID particleID);
    GarroTix.Orion.Core.ISubParticle Dequeue();
    bool Enqueue(GarroTix.Orion.Core.ISubParticle p);
    void Enqueue(GarroTix.Orion.Core.ISubParticle p, int delay);
    void Clear();
    void Flush();
    void Start();
    void Stop();
}
}
