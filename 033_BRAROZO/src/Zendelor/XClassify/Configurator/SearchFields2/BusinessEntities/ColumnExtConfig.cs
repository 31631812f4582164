/*
 * Holds the input settings for one table-search column. ColumnExtConfig owns a single
 * ColumnInputValueWrapper created in its constructor. The wrapper records the chosen
 * ColumnInputValueType together with the static, referenced-field and test strings that go with
 * it.
 */
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities
{
	[ComVisible(false)]
    public class ColumnExtConfig
    {
        /// <summary>
        /// The setter is private, so the wrapper instance stays the same for the object's life and
        /// callers change its properties in place, as SearchField.LoadFromDNode does.
        /// </summary>
        public ColumnInputValueWrapper InputValue { get; private set; }

        public ColumnExtConfig()
        {
            this.InputValue = new ColumnInputValueWrapper();
        }
    }

    [ComVisible(false)]
    public class ColumnInputValueWrapper
    {
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), NotifyParentProperty(true)]
        public ColumnInputValueType InputSource { get; set; }

        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), Description("Specified static value will be used."), DisplayName("Static value"), DefaultValue(typeof(string), ""), NotifyParentProperty(true)]
        public string StaticValue { get; set; }

        [Description("External field to use as input source."), DisplayName("Field name")]
        public string RefField { get; set; }

        [Description("Test value for test actions within the Soultion Designer if a field content have to be used during real processing."), DisplayName("Test value")]
        public string TestValue { get; set; }

        /// <summary>
        /// True only when all three strings are null or empty and InputSource is None.
        /// SearchField.saveByReflection writes nothing for a wrapper in that state.
        /// </summary>
        internal bool IsEmpty()
        {
            return string.IsNullOrEmpty(StaticValue) && string.IsNullOrEmpty(RefField) && string.IsNullOrEmpty(TestValue) && this.InputSource == Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities.ColumnInputValueType.None;
        }
    }
}
