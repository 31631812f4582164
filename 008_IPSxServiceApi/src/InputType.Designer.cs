// The part of InputType that the designer's add-input wizard (026) calls: a copy of a listed input type for the project.
namespace IPSxServiceApi
{
    public partial class InputType
    {
        /// <summary>A copy with the same name, plug-in and default flag, its settings copied by their plug-in, in no list.</summary>
        public InputType Clone()
        {
            return new InputType(Name, IsDefault == true) { DisplayName = DisplayName, Plugin = Plugin, Settings = Settings == null ? null : Settings.Clone() };
        }
    }
}
