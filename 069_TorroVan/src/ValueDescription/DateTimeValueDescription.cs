/*
 * Describes DateTime values with an optional list of allowed value strings. New values are the
 * current local time, duplicates are rebuilt from ticks, and validation adds no errors.
 */
using System;
using TorroVan.LowLevel;

namespace TorroVan.ValueDescription
{
    public class DateTimeValueDescription : ValueDescription<DateTime>
    {
        /// <summary>
        /// A null array means no list was given. ValidateValue does not read this list.
        /// </summary>
        private string[] AllowedValues;
        public string[] AllowedValuesList
        {
            get { 
                return AllowedValues; 
            }
            set {
                AllowedValues = value;
            }
        }        
        public DateTimeValueDescription() 
        {
            this.AllowedValues = null;
        }

        public DateTimeValueDescription(DateTimeValueDescription toCopy)
        {
            // Clones the array so the two descriptions do not share one array; the strings
            // themselves are shared.
            this.AllowedValues = toCopy.AllowedValues == null ? null : (string[])(toCopy.AllowedValues.Clone());
        }

        public DateTimeValueDescription(string[] allowedValue)
        {
            // Keeps the caller's array reference without copying it.
            this.AllowedValues = allowedValue;
        }

        public DateTime CreateValue()
        {
            return DateTime.Now;
        }

        public DateTime DuplicateValue(DateTime toDuplicate)
        {
            // Built from ticks only, so the copy's Kind is Unspecified whatever the source's Kind
            // was.
            return new DateTime(toDuplicate.Ticks);
        }

        public Type GetValueType()
        {
            return typeof(DateTime);
        }

        public void ValidateValue(DateTime value, ErrorBag errorBag)
        {
        }
    }
}
