// Stands in for the product core IPSxCore: the designer's helpers that show or hide elements, find an element's window and name a new item.
using System.Collections;
using System.Linq;
using System.Windows;

namespace IPSxCore
{
    public static partial class Helper
    {
        /// <summary>Shows the elements, or collapses them; null elements are skipped.</summary>
        public static void SetVisibility(bool visible, params UIElement[] elements)
        {
            foreach (var element in elements)
                if (element != null) element.Visibility = GetVisibility(visible);
        }

        /// <summary>The window that holds the element, the owner of the dialogs it opens.</summary>
        public static Window GetOwner(DependencyObject element)
        {
            return element == null ? null : Window.GetWindow(element);
        }

        /// <summary>"stem 1", "stem 2"…: the first that no item of the list (but the one named) bears as display name.</summary>
        public static string GetUniqueName(string stem, IEnumerable existing, object named = null)
        {
            var names = existing == null ? new string[0] : existing.OfType<IHierarchicalData>().Where(x => !ReferenceEquals(x, named)).Select(x => x.DisplayName).ToArray();
            int i = 1;
            while (names.Contains(stem + " " + i, System.StringComparer.InvariantCultureIgnoreCase))
                i++;
            return stem + " " + i;
        }
    }
}
