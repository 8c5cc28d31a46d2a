/*
 * A serializable particle that raises PropertyChanged through two handler chains, so handlers that
 * cannot be serialized are left out of the saved object while the rest are saved with it.
 */
using System;
using System.ComponentModel;

namespace GarroTix.Orion.Core {
    [Serializable]
    public class Particle : SubParticle, IParticle {
        [NonSerialized]
        private PropertyChangedEventHandler _nonSerializableHandlers;
        private PropertyChangedEventHandler _serializableHandlers;

        #region IPropertyChangedEventProvider Members
        public event PropertyChangedEventHandler PropertyChanged {
            add {
                // Non-public methods, and instance methods of types not marked serializable, go to
                // the NonSerialized chain; public static methods and public methods of
                // serializable types are kept.
                if (!value.Method.IsPublic || (!value.Method.DeclaringType.IsSerializable && !value.Method.IsStatic))
                    this._nonSerializableHandlers += value;
                else
                    this._serializableHandlers += value;
            }
            remove {
                if (!value.Method.IsPublic || (!value.Method.DeclaringType.IsSerializable && !value.Method.IsStatic))
                    this._nonSerializableHandlers -= value;
                else
                    this._serializableHandlers -= value;
            }
        }

        [EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        protected virtual void OnPropertyChanged(string propertyName) {
            // Non-serializable handlers run first, then serializable ones, each with its own event
            // args; reading each field into a local stops a removal between check and call from
            // invoking null.
            PropertyChangedEventHandler nonSerializableHandlers = _nonSerializableHandlers;
            PropertyChangedEventHandler serializableHandlers;
            if (nonSerializableHandlers != null)
                nonSerializableHandlers(this, new PropertyChangedEventArgs(propertyName));

            serializableHandlers = _serializableHandlers;
            if (serializableHandlers != null)
                serializableHandlers(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion

        /// <summary>
        /// A particle without a window of its own has nothing to bring to the front.
        /// </summary>
        public virtual void FocusEnsure() {
        }
    }
}
