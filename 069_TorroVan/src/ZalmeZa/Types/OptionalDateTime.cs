/*
 * Wraps a DateTime in a class, so a variable of this type can be null.
 */
using System;

namespace ZalmeZa.Types
{
    public class OptionalDateTime
    {
        public DateTime DateTime;

        /// <summary>
        /// Leaves the field at its default value, DateTime.MinValue.
        /// </summary>
        public OptionalDateTime() { 
        }

        public OptionalDateTime(int year, int month, int day) {
            this.DateTime = new DateTime(year,month,day);
        }
    }



}
