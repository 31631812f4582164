namespace BRAROZO.X4D.FSController.Properties
{
    /// <summary>The service's messages, read from Resources.resx.</summary>
    internal static class Resources
    {
        static System.Resources.ResourceManager resourceMan;
        internal static System.Globalization.CultureInfo Culture { get; set; }

        internal static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new System.Resources.ResourceManager("BRAROZO.X4D.FSController.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static string Exmessstack { get { return ResourceManager.GetString("Exmessstack", Culture); } }
        internal static string ExmessstackUnhand { get { return ResourceManager.GetString("ExmessstackUnhand", Culture); } }
        internal static string LicNotExisting { get { return ResourceManager.GetString("LicNotExisting", Culture); } }
        internal static string NoProperties { get { return ResourceManager.GetString("NoProperties", Culture); } }
        internal static string NoQueues { get { return ResourceManager.GetString("NoQueues", Culture); } }
        internal static string NoWFCFG { get { return ResourceManager.GetString("NoWFCFG", Culture); } }
        internal static string ProfNotFound { get { return ResourceManager.GetString("ProfNotFound", Culture); } }
    }
}
