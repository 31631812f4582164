// Stands in for WPFLocalizeExtension's engine: the product's string lookup Babl, on the string table of 031 (IPSxText.Resources.ResTexts in IPSxTextResources).
using System;
using System.Globalization;
using System.Reflection;
using System.Resources;

namespace WPFLocalizeExtension.Engine
{
    public static class Babl
    {
        private static ResourceManager _texts;
        private static bool _looked;

        private static ResourceManager Texts
        {
            get
            {
                if (!_looked)
                {
                    _looked = true;
                    try { _texts = new ResourceManager("IPSxText.Resources.ResTexts", Assembly.Load("IPSxTextResources")); }
                    catch (Exception) { _texts = null; }
                }
                return _texts;
            }
        }

        public static CultureInfo Culture { get; set; } = CultureInfo.CurrentUICulture;

        public static bool TryGetString(string key, out string value)
        {
            value = null;
            if (string.IsNullOrEmpty(key) || Texts == null) return false;
            try { value = Texts.GetString(key, Culture); }
            catch (MissingManifestResourceException) { value = null; }
            return value != null;
        }

        /// <summary>The text of the key, or the key itself where no table holds it.</summary>
        public static string GetString(string key)
        {
            string value;
            return TryGetString(key, out value) ? value : key;
        }
    }
}
