/*
 * Queue with Dequeue overloads by IPID or IOID; Enqueue returns bool.
 */
namespace GarroTix.Orion.Q {
public interface IListQueue<T> {
    void Clear();
    int Count { get;}
    T Dequeue();
    T Dequeue(GarroTix.Orion.Core.IPID id);
    T Dequeue(GarroTix.Orion.Core.IOID id);
    bool Enqueue(T p);
}
}
