/*
 * A bindable parameter value holds four slots (replacement, initial, current and display), and a
 * TypeConverter lets it be edited as text. Converting from a string builds a new value whose
 * initial, current and display slots all start as that string. Converting to a string uses
 * ToString, which renders only the display slot. Each property setter raises a change notification
 * named after that property through OnPropertyChanged, inherited from Objekt.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;

using GarroTix.Utility.Objects;

namespace GarroTix.Utility.Documents.Parameters
{
    /// <summary>
    /// It is attached to DocumentParameterValue by the TypeConverter attribute below, and
    /// BindingWithConverter reads that attribute to find and create it.
    /// </summary>
    public class ParameterValueConverter : TypeConverter
    {
        // पैरामीटर मान वस्तु को स्ट्रिंग में कनवर्ट करेगा और विपरीत
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            bool result = false;

            if (sourceType == typeof(string))
            {
                result = true;
            }
            else
            {
                result = base.CanConvertFrom(context, sourceType);
            }
            
            return result;
        }

        // स्ट्रिंग को पैरामीटर मान वस्तु में कनवर्ट करेगा
        public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            object result = value;

            // value must not be null, because its runtime type is read before any check.
            Type type = value.GetType();

            if (type == typeof(string))
            {
                // A string such as "42" becomes a value whose initial, current and display slots
                // all hold "42". The replacement slot stays null.
                result = new DocumentParameterValue((string)value);
            }
            else
            {
                result = base.ConvertFrom(context, culture, value);
            }

            return result;
        }

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            bool result = false;

            if (destinationType == typeof(string))
            {
                result = true;
            }
            else
            {
                result = base.CanConvertTo(context, destinationType);
            }

            return result;
        }

        public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
        {
            object result = value;

            if (destinationType == typeof(string))
            {
                // For a DocumentParameterValue this calls the ToString override below, so a null
                // display slot yields null rather than text.
                result = value.ToString();
            }
            else
            {
                result = base.ConvertTo(context, culture, value, destinationType);
            }

            return result;
        }
    }

    [Serializable]
    [TypeConverter(typeof(ParameterValueConverter))]
    public class DocumentParameterValue : Objekt
    {
        private object replacementValue = null;
        private object initialValue = null;
        /// <summary>
        /// It is internal, so code in this assembly can change the current value without the
        /// notification that the CurrentValue setter raises.
        /// </summary>
        internal object currentValue = null;
        private object displayValue = null;

        /// <summary>
        /// All four slots stay null, so ToString returns null until DisplayValue is set.
        /// </summary>
        public DocumentParameterValue()
        {

        }

        public DocumentParameterValue(string initialValue)
        {
            this.initialValue = initialValue;
            currentValue = initialValue;
            displayValue = initialValue;
        }


        public object ReplacementValue
        {
            get { return replacementValue; }
            set
            {
                replacementValue = value;
                OnPropertyChanged("ReplacementValue");
            }
        }

        public object InitialValue
        {
            get { return initialValue; }
            set
            {
                initialValue = value;
                OnPropertyChanged("InitialValue");
            }
        }

        public object CurrentValue
        {
            get { return currentValue; }
            set
            {
                currentValue = value;
                OnPropertyChanged("CurrentValue");
            }
        }

        public object DisplayValue
        {
            get { return displayValue; }
            set
            {
                displayValue = value;
                OnPropertyChanged("DisplayValue");
            }
        }

        /// <summary>
        /// Returns null when the display slot is null. A collection is shown one item per line:
        /// items "a" and "b" build "a\r\nb\r\n", and cutting the last two characters gives
        /// "a\r\nb". An empty collection leaves result null, so the cut is skipped and null is
        /// returned.
        /// </summary>
        public override string ToString()
        {
            string result = null;

            if (displayValue != null)
            {
                if (displayValue is ICollection)
                {
                    ICollection col = (ICollection)displayValue;

                    foreach (object o in col)
                    {
                        result += string.Format("{0}\r\n", o.ToString());
                    }

                    if (result != null) result = result.Substring(0, result.Length - 2);
                }
                else
                {
                    result = displayValue.ToString();
                }
            }

            return result;
        }
    }
}
