/*
 * Holds a set of blank page definitions together with the image entries that belong to them. Both
 * are reached through plain get/set properties that store and return the references as given, with
 * no checks.
 */
namespace Zendelor.BlankPageDetection
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Configuration for management of blank page configurations
    /// </summary>
    [ComVisible(false)]
    public class BlankPageConfigPresenter
    {
        ////////////////////////////////////////////////////////////////////////
        // Private member variables
        ////////////////////////////////////////////////////////////////////////
        
        private BlankPageImages _blankPageImages;
        /// <summary>
        /// Definitions are paired with BlankPageImage entries by id;
        /// BlankPageUtils.ReindexBlankPages takes exactly this pair and throws when their
        /// non-deleted counts differ.
        /// </summary>
        private BlankPagesPar _blankPagesPar;

        ////////////////////////////////////////////////////////////////////////
        // Interface/properties
        ////////////////////////////////////////////////////////////////////////

        public BlankPageImages blankPageImages
        {
            set
            {
                _blankPageImages = value;
            }
            get
            {
                return _blankPageImages;
            }
        }

        public BlankPagesPar blankPagesPar
        {
            set
            {
                _blankPagesPar = value;
            }
            get
            {
                return _blankPagesPar;
            }
        }
    }
}
