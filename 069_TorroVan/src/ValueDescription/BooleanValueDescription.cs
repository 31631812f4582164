/*
 * Describes Boolean values: new values start as true, duplicates are the same value, and
 * validation adds no errors.
 */
using System;
using TorroVan.LowLevel;

namespace TorroVan.ValueDescription
{
    public class BooleanValueDescription : ValueDescription<Boolean>
    {
        public BooleanValueDescription() 
        {
        }

        /// <summary>
        /// Has nothing to copy, since the class has no state.
        /// </summary>
        public BooleanValueDescription(BooleanValueDescription toCopy)
        {
        }

        public Boolean CreateValue()
        {
            return true;
        }

        public Boolean DuplicateValue(Boolean toDuplicate)
        {
            return toDuplicate;
        }

        public Type GetValueType()
        {
            return typeof(Boolean);
        }

        public void ValidateValue(Boolean value, ErrorBag errorBag)
        {
        }
    }
}
