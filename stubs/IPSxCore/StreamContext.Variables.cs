// Stands in for the product's missing core IPSxCore: the variables the expressions of a stream (conditions, naming) read:
// the program's (System.*), the stream's own, and those of its current batch, document and page.
namespace IPSxCore
{
    public partial class StreamContext
    {
        /// <summary>
        /// The global variables, the stream's variables, then Batch.Name/Type and Document.Name/Type with the fields of the
        /// batch and document as &lt;kind&gt;.&lt;field&gt; (kind: the item's Kind, else Batch or Document), and Page.Index.
        /// </summary>
        public VariableCollection GetVariables()
        {
            var variables = new VariableCollection();
            if (GlobalContext.Instance != null)
                foreach (var pair in GlobalContext.Instance.Variables) variables[pair.Key] = pair.Value;
            foreach (var pair in Global.Variables) variables[pair.Key] = pair.Value;
            AddFolder(variables, Global.Batch, "Batch");
            AddFolder(variables, Global.Document, "Document");
            variables["Page.Index"] = Global.PageIndex;
            return variables;
        }

        private static void AddFolder(VariableCollection variables, Folder folder, string kind)
        {
            if (folder == null) return;
            variables[kind + ".Name"] = folder.Name;
            if (folder.IndexingType != null) variables[kind + ".Type"] = (string)folder.IndexingType.DisplayName ?? (string)folder.IndexingType.Name;
            if (folder.Fields == null) return;
            foreach (Field field in folder.Fields)
                variables[((string)folder.Kind ?? kind) + "." + field.Name] = field.Value;
        }
    }
}
