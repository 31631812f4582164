using System;
using TorroVan.LowLevel;

namespace TorroVan.ValueDescription
{
    /// <summary>
    /// Describes a color value held as a string. The allowed list, when set, limits the colors
    /// offered; null means any color is accepted.
    /// </summary>
    public class ColorValueDescription : ValueDescription<String>
    {
        // PATTERNS

        private static readonly String COLOR_HEX_PATTERN = "^#([A-Fa-f0-9]{8})$";

        // INSTANCES

        /// <summary>
        /// La liste de toutes les couleurs statiques disponibles. Si <code>null</code> alors toutes les couleurs sont acceptées.
        /// </summary>
        private String[] AllowedValues;

        // CONSTRUCTORS

        public ColorValueDescription()
        {
            AllowedValues = null;
        }

        /// <summary>
        /// Copies the allowed list by cloning the array, so later edits to one description's array
        /// never show through in the copy.
        /// </summary>
        public ColorValueDescription(ColorValueDescription toCopy)
        {
            AllowedValues = toCopy.AllowedValues == null ? null : (String[])toCopy.AllowedValues.Clone();
        }

        public ColorValueDescription(String[] allowedValue)
        {
            // Keeps the caller's array itself, not a copy, so changes the caller makes to it
            // afterwards are seen here.
            AllowedValues = allowedValue;
        }

        // LOGIC

        public String CreateValue()
        {
            // A new color value starts as the empty string.
            return String.Empty;
        }

        /// <summary>
        /// Strings are immutable, so returning the same reference is enough to duplicate the value.
        /// </summary>
        public String DuplicateValue(String toDuplicate)
        {
            return toDuplicate;
        }

        public Type GetValueType()
        {
            return typeof(String);
        }

        public void ValidateValue(String value, ErrorBag errorBag)
        {
        }

        // GETTER & SETTER

        /// <summary>
        /// La liste de toutes les couleurs statiques disponibles. Si <code>null</code> alors toutes les couleurs sont acceptées.
        /// </summary>
        public String[] AllowedValuesList
        {
            get { return AllowedValues; }
            set { AllowedValues = value; }
        }

    }
}
