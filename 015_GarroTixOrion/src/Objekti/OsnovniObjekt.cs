/*
 * Gives every instance a fresh OID and raises PropertyChanged. Subscribers are kept in two
 * delegate lists, so serializing the object carries only handlers that can themselves be
 * serialized. The other list is marked NonSerialized and is empty after deserialization.
 */
namespace GarroTix.Orion.Objekti {
    using System;
    using System.Collections.Concurrent;
    using System.ComponentModel;

    using GarroTix.Orion.Core;

    [Serializable]
    public class OsnovniObjekt : IOsnovniObjekt {

        public IPID Identification {
            get {
                return ID;
            }
            set {
                // The cast means any IPID that is not an OID throws InvalidCastException.
                ID = (OID)value;
            }
        }

        /// <summary>
        /// Each new instance gets its own Guid; deserialization restores the stored one instead.
        /// </summary>
        OID id = new OID( Guid.NewGuid() );
        public OID ID {
            get {
                return id;
            }
            set {
                id = value;
                OnPropertyChanged( "ID" );
            }
        }

        #region PropertyChannedHandling
        // Do not serialize the _nonSerializableHandlers delegate pointers.
        [NonSerialized]
        // Holds the delegates for the non-serializable subscribers.
        private PropertyChangedEventHandler _nonSerializableHandlers;

        // Holds the delegates for the serializable subscribers.
        private PropertyChangedEventHandler _serializableHandlers;

        public event PropertyChangedEventHandler PropertyChanged {
            add {
                // A handler counts as serializable only if its method is public and either static
                // or declared on a [Serializable] type. For example, a private handler on a form
                // goes to the non-serialized list. A null handler throws NullReferenceException.
                if( value.Method.IsPublic && ( value.Method.DeclaringType.IsSerializable || value.Method.IsStatic ) )
                    _serializableHandlers += value;
                else
                    _nonSerializableHandlers += value;
            }
            remove {
                // Same test as add, so a delegate is removed from the list it was added to.
                if( value.Method.IsPublic && ( value.Method.DeclaringType.IsSerializable || value.Method.IsStatic ) )
                    _serializableHandlers -= value;
                else
                    _nonSerializableHandlers -= value;
            }
        }

        /// <summary>
        /// This protected method is called by derived classes to invoke this event.
        /// </summary>
        /// <param name="propertyName"></param>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected virtual void OnPropertyChanged( string propertyName ) {
            // Each list is read into a local before the null check, so the call uses the delegate
            // the check saw. Non-serialized subscribers are notified before serialized ones.
            PropertyChangedEventHandler nonSerHandlers = _nonSerializableHandlers;
            if( nonSerHandlers != null )
                nonSerHandlers( this, new PropertyChangedEventArgs( propertyName ) ); // fire the event

            PropertyChangedEventHandler serHandlers = _serializableHandlers;
            if( serHandlers != null )
                serHandlers( this, new PropertyChangedEventArgs( propertyName ) ); // fire the event      
        }
        #endregion
    }
}
