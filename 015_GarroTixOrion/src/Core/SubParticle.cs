/*
 * Holds a particle's identification, key, caption and description as plain fields, and gives every
 * new instance a fresh GUID-based identification.
 */
using System;

namespace GarroTix.Orion.Core {
    [Serializable]
    public class SubParticle : ISubParticle {
        internal IPID id;
        internal string key;
        internal string caption;
        internal string description;

        public SubParticle() {
            this.id = PID.NewPID();
        }

        public SubParticle(string key, string caption)
            : this() {
            // The identification's key is overwritten with the given key, so Identification.Key
            // and Key start out equal; setting Key later changes only the field.
            this.Identification.Key = this.key = key;
            this.caption = caption;
        }

        #region IIdentificationProvider Members

        public IPID Identification {
            get { return this.id; }
            set { this.id = value; }
        }

        #endregion

        #region ISubParticle Members

        public string Key {
            get { return this.key; }
            set { this.key = value; }
        }

        public string Caption {
            get { return this.caption; }
            set { this.caption = value; }
        }

        public string Description {
            get { return this.description; }
            set { this.description = value; }
        }

        #endregion
    }
}
