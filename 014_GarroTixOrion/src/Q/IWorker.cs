/*
 * Worker contract: StartThread takes a name and a ParameterizedThreadStart, StopThread takes
 * nothing, and Running, Shutdown, CleanExit and ShutdownDone expose its state.
 */
namespace GarroTix.Orion.Q {
public interface IWorker : GarroTix.Orion.Core.ISubParticle, GarroTix.Orion.Core.IOID {
    string Name { get; set;}
    bool Running { get; set;}
    void StartThread(string name, System.Threading.ParameterizedThreadStart pts);
    void StopThread();
    System.Threading.ManualResetEvent ShutdownDone { get; set;}
    bool CleanExit { get; set;}
    bool Shutdown { get; set;}
}
}
