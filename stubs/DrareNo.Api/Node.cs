// Stands in for the connector framework (DrareNo): an entry of a repository listing as the connectors return it (written by i20 beside i19's files).
namespace DrareNo
{
    public class Node
    {
        public string Id { get; set; }
        public string Name { get; set; }
        /// <summary>"File", "Folder" or "Collection".</summary>
        public string Type { get; set; }
        public string Path { get; set; }
    }
}
