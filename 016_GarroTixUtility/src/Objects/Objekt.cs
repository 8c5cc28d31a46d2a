/*
 * Serializable base class whose OnPropertyChanged raises PropertyChanged with the given property
 * name for any subscribed listeners.
 */
using System.ComponentModel;

namespace GarroTix.Utility.Objects
{
    [System.Serializable()]
    public class Objekt : INotifyPropertyChanged
    {
        #region INotifyPropertyChangedMembers

        public event PropertyChangedEventHandler PropertyChanged;
        public virtual void OnPropertyChanged(string propertyName)
        {
            // With no subscribers the event is null, and this check keeps it from being invoked.
            if (null != PropertyChanged)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        #endregion

    }
}
