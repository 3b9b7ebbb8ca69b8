namespace WPSCommon.Util
{
    using System;
    using System.ComponentModel;

    using WPSCommon.Util;

    /// <summary>
    /// PropertyChanged event handling.
    /// </summary>
    public class PropertyChangedBase
    {
        /// <summary>PropertyChanged event.</summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Is on PropertyChanged.
        /// </summary>
        /// <param name="propertyName">property name</param>
        /// <exception cref="Exception">Invalid property name</exception>
        public virtual void OnPropertyChanged(string propertyName)
        {
            this.VerifyPropertyName(propertyName);

            PropertyChangedEventHandler handler = this.PropertyChanged;

            if (handler != null)
            {
                var e = new PropertyChangedEventArgs(propertyName);
                handler(this, e);
            }
        }

        /// <summary>
        /// Verify the name of the property
        /// </summary>
        /// <param name="propertyName">property name</param>
        /// <exception cref="Exception">Invalid property name</exception>
        public void VerifyPropertyName(string propertyName)
        {
            // Verify that the property name 
            // matches a real, public, instance property
            // on this object...
            if (TypeDescriptor.GetProperties(this)[propertyName] == null)
                throw new Exception("Invalid property name: " + propertyName);
        }
    }
}
