// Stands in for the product core IPSxCore: a plug-in's settings hand out the editor its factory makes for them (designer, 026).
using System.Windows.Controls;

namespace IPSxCore
{
    public partial class Settings
    {
        public PluginFactory Factory { get; set; }

        public Control CreateUserInterface(object parameter)
        {
            return Factory == null ? null : Factory.CreateUserInterface(this, parameter);
        }
    }
}
