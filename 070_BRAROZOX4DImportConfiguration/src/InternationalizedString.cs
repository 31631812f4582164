/*
 * Holds a master string with optional translations keyed by language code, picks a text for a
 * language with fallbacks, and stores itself in a DNode. TranslatedString uses the current thread
 * culture. GetTranslationByLanguage falls back to EN and then to the master, and equality looks
 * only at the master.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Zendelor.LibDGraph2.Interop;

namespace BRAROZO.X4D.Import.Configuration
{
    public class InternationalizedString
    {
        string master;

        public string MasterString { get { return master; } set { master = value; } }
        public string TranslatedString
        {
            get
            {
                // TwoLetterISOLanguageName is lowercase, such as de, and the dictionary compares
                // keys case-sensitively, so translations must be stored under lowercase codes to
                // be found here.
                string tol = System.Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName;
                return GetTranslationByLanguage(tol);
            }
        }
        public List<string> AvailableLanguages()
        {
            return translations.Keys.ToList();
        }
        /// <summary>
        /// Tries the language, then the key EN, then the master; for example, with only {EN: Name}
        /// a request for fr returns Name.
        /// </summary>
        public string GetTranslationByLanguage(string lang)
        {
            if (translations == null)
                return master;

            string retVal = null;

            bool found = translations.TryGetValue(lang, out retVal);
            if (!found)
                found = translations.TryGetValue("EN", out retVal);
            if (!found)
                retVal = master;

            return retVal;
        }

        /// <summary>
        /// Creates the map on first use; an existing language is overwritten.
        /// </summary>
        public void SetTranslationByLanguage(string lang, string value)
        {
            if (translations == null)
                translations = new Dictionary<string, string>();

            if (translations.ContainsKey(lang))
            {
                translations[lang] = value;
            }
            else
                translations.Add(lang, value);
        }

        Dictionary<string, string> translations;

        /// <summary>
        /// Each inner array is {language, text}; a repeated language keeps its last text.
        /// </summary>
        public InternationalizedString(string master, params object[][] prm)
        {
            Dictionary<string, string> translations = new Dictionary<string, string>();
            foreach (object[] pair in prm)
            {
                string k = pair[0].ToString();
                string v = pair[1].ToString();
                translations[k] = v;
            }

            this.master = master;
            this.translations = translations;
        }

        public InternationalizedString(string master, Dictionary<string, string> translations)
        {
            this.master = master;
            this.translations = translations;
        }

        public override string ToString()
        {
            return master;
        }

        internal void SaveAsDNode(DNode node)
        {
            node.set_Attribute("MasterName", MasterString);
            if (translations != null)
            {
                // Translations go into a DisplayNames child as a blob written by
                // Property.ObjectToByteArray, and LoadFromDNode reads them back with
                // ObjectFromByteArray.
                byte[] data = Property.ObjectToByteArray(translations);
                node.CreateDescendant("DisplayNames").SetValueBlob(ref data);
            }
        }

        internal static InternationalizedString LoadFromDNode(DNode node)
        {
            string master = node.get_Attribute("MasterName");

            Dictionary<string, string> translations;

            // Any failure reading the blob leaves an empty map, so every lookup then falls back to
            // the master.
            try
            {
                translations = (Dictionary<string, string>)Property.ObjectFromByteArray(node.GetDescendant("DisplayNames").GetValueBlob());
            }
            catch (Exception e)
            {
                string s = e.Message;
                translations = new Dictionary<string, string>();
            }

            return new InternationalizedString(master, translations);
        }

        /// <summary>
        /// Only the master decides equality and the hash; translations are ignored.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;

            if (!(obj is InternationalizedString))
                return false;
            return (obj as InternationalizedString).master == master;
        }

        public override int GetHashCode()
        {
            return master.GetHashCode();
        }

    }
}
