/*
 * Appends ready-made ExpressionSample entries that describe the current project to a caller's
 * list. There is one entry per page type, batch type, document type or zone, and each pairs a
 * display name with a condition expression. Each public method returns without adding anything
 * when there is no current project.
 */
using System.Collections.ObjectModel;
using IPSxControls;
using IPSxPlugin.Input;
using IPSxServiceApi;

namespace IPSxDesigner
{
    internal static class ExpressionControlEx
    {
        private static void addPageType(PageDefinition pageDefinition, ref ObservableCollection<ExpressionSample> samples)
        {
            // For example, a page type named Cover yields the sample Page.Type == "Cover". Nested
            // page definitions are then added depth-first after their parent.
            samples.Add(new ExpressionSample(pageDefinition.DisplayName, "Page.Type == \"" + pageDefinition.DisplayName + "\""));

            foreach (var page in pageDefinition.Pages)
                addPageType(page, ref samples);
        }

        public static void AddPageTypes(ref ObservableCollection<ExpressionSample> samples)
        {
            if (Project.Current == null)
                return;

            if (Project.Current.Pages.Count == 0)
                return;

            foreach (var page in Project.Current.Pages)
                addPageType(page, ref samples);
        }

        public static void AddBatchTypes(ref ObservableCollection<ExpressionSample> samples)
        {
            if (Project.Current == null)
                return;

            // Batch samples are added only when the project has two or more batches; with one or
            // none the list is left unchanged. Document types follow the same rule below.
            if (Project.Current.Batches.Count > 1)
            {
                foreach (var batch in Project.Current.Batches)
                    samples.Add(new ExpressionSample(batch.DisplayName, "Batch.Type == \"" + batch.DisplayName + "\""));
            }
        }

        public static void AddDocumentTypes(ref ObservableCollection<ExpressionSample> samples)
        {
            if (Project.Current == null)
                return;

            if (Project.Current.Documents.Count > 1)
            {
                foreach (var document in Project.Current.Documents)
                    samples.Add(new ExpressionSample(document.DisplayName, "Document.Type == \"" + document.DisplayName + "\""));
            }
        }

        public static void AddZones(ref ObservableCollection<ExpressionSample> samples, string format = null)
        {
            if (Project.Current == null)
                return;

            // Zones are listed only when the project has at least one document definition.
            if (Project.Current.Documents.Count == 0)
                return;

            foreach (var zone in Project.Current.GetZones())
            {
                string condition = "!IsNullOrEmpty(Image." + zone.DisplayName + ")";
                // A non-empty format replaces the default condition, with {0} standing for the
                // zone name. For a zone named Total, the default is !IsNullOrEmpty(Image.Total).
                if (!string.IsNullOrEmpty(format))
                    condition = string.Format(format, zone.DisplayName);
                
                samples.Add(new ExpressionSample(zone.DisplayName, condition));
            }
        }
    }
}
