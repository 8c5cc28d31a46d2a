/*
 * Contracts for bindable, typed lists that carry their own identification, take items from an
 * enumerator and select items by type, directly or through nested lists; the generic form adds
 * lookup by key string or IPID.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;

namespace GarroTix.Orion.Core {
    public interface IParticleList : ITypedList, IBindingList, IOID {
        void AddRange(IEnumerator e);
        IEnumerable Get<Tip>();
        IEnumerable GetRecursive(Type Tip);
    }

    public interface IParticleList<T> : IParticleList, ITypedList, IBindingList, IOID {
        bool Contains(IPID o);
        T this[string oznaka] { get; }
        T this[IPID id] { get; }
        T GetByOID(IPID id);
    }
}
