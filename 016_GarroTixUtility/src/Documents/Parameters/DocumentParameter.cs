using System;
using System.ComponentModel;
using GarroTix.Utility.Objects;

namespace GarroTix.Utility.Documents.Parameters
{
    /// <summary>
    /// One query parameter as the parameter dialogs list it: its name, whether it is used, and
    /// its value (initial, current and displayed).
    /// </summary>
    [Serializable]
    public class DocumentParameter : Objekt
    {
        private string name;
        private DocumentParameterValue value;
        private bool enabled;
        private bool copyDisplayValueIntoCurrentValue;

        public DocumentParameter(string name, string initialValue, bool enabled)
        {
            this.name = name;
            this.value = new DocumentParameterValue(initialValue);
            this.enabled = enabled;
        }

        public string Name
        {
            get { return name; }
            set { name = value; OnPropertyChanged("Name"); }
        }

        public DocumentParameterValue Value
        {
            get { return value; }
            set { this.value = value; OnPropertyChanged("Value"); }
        }

        public bool Enabled
        {
            get { return enabled; }
            set { enabled = value; OnPropertyChanged("Enabled"); }
        }

        /// <summary>
        /// Tells the value editor that the displayed value is also the current value.
        /// </summary>
        public bool CopyDisplayValueIntoCurrentValue
        {
            get { return copyDisplayValueIntoCurrentValue; }
            set { copyDisplayValueIntoCurrentValue = value; }
        }

        public override string ToString()
        {
            return name;
        }
    }

    /// <summary>
    /// The parameter list the dialogs bind their grid to.
    /// </summary>
    [Serializable]
    public class DocumentParameters : BindingList<DocumentParameter>
    {
    }
}
