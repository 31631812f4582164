// The generated half of ResTexts that the folder lacks: the resource manager over ResTexts.resx.
using System.Globalization;
using System.Resources;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("IPSxTextResources.Tests")]

namespace IPSxText.Resources {

    internal partial class ResTexts {

        /// <summary>
        /// Created on the first read of ResourceManager and reused after that. The base name must
        /// match the embedded ResTexts resource's full name, or lookups through it fail.
        /// </summary>
        private static ResourceManager resourceMan;

        private static CultureInfo resourceCulture;

        internal ResTexts() {
        }

        internal static ResourceManager ResourceManager {
            get {
                if (resourceMan == null) {
                    resourceMan = new ResourceManager("IPSxText.Resources.ResTexts", typeof(ResTexts).Assembly);
                }
                return resourceMan;
            }
        }

        /// <summary>
        /// Holds whatever culture callers set. It starts null, and nothing shown here reads it.
        /// </summary>
        internal static CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }
    }
}
