// The host application's resource dictionaries, which are not here: the designer's own
// DesignerResources.xaml (placeholder images, brushes, styles) takes their place.
using System;
using System.Linq;
using System.Windows;

namespace IPSxDesigner
{
    internal static class DesignerResources
    {
        private static readonly Uri Source = new Uri("/IPSxDesigner;component/DesignerResources.xaml", UriKind.Relative);

        /// <summary>
        /// Merges DesignerResources.xaml into the running WPF application's resources once, so that
        /// FindResource finds the keys; without an application nothing is done.
        /// </summary>
        public static void Merge()
        {
            var application = Application.Current;
            if (application == null || application.Resources.MergedDictionaries.Any(d => d.Source == Source))
                return;
            application.Resources.MergedDictionaries.Add(new ResourceDictionary { Source = Source });
        }
    }
}
