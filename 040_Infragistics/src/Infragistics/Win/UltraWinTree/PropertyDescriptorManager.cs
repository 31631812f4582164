/*
 * Caches PropertyDescriptorInfo wrappers in a Hashtable keyed by the wrappers themselves, so
 * lookups rely on their Equals and GetHashCode. Any two collections with the same names and
 * property types, in any order, get the same shared wrapper back.
 */
using System.Collections;
using System.ComponentModel;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Keeps one shared PropertyDescriptorInfo for each distinct set of property descriptors.
    /// </summary>
    internal class PropertyDescriptorManager : DisposableObject
    {
        private Hashtable propCollectionHash;

        public PropertyDescriptorManager()
        {
            this.propCollectionHash = new Hashtable();
        }

        public PropertyDescriptorInfo GetPropDescWrapper(PropertyDescriptorCollection props)
        {
            // A new wrapper is built first to serve as the lookup key. When a match exists, the
            // new one is discarded and the cached one returned, so a caller may receive a wrapper
            // built from a different but equal collection.
            PropertyDescriptorInfo newWrapper = new PropertyDescriptorInfo(props);
            PropertyDescriptorInfo existingWrapper = this.propCollectionHash[newWrapper] as PropertyDescriptorInfo;
            if (existingWrapper != null)
                return existingWrapper;

            this.propCollectionHash.Add(newWrapper, newWrapper);

            return newWrapper;
        }

        public PropertyDescriptorInfo GetPropDescWrapper(PropertyDescriptor prop)
        {
            // Applies the same caching to a single descriptor, wrapped in a one-item collection.
            PropertyDescriptor[] propertyDescriptors = new PropertyDescriptor[1] { prop };
            PropertyDescriptorCollection props = new PropertyDescriptorCollection(propertyDescriptors);
            PropertyDescriptorInfo newWrapper = new PropertyDescriptorInfo(props);
            PropertyDescriptorInfo existingWrapper = this.propCollectionHash[newWrapper] as PropertyDescriptorInfo;
            if (existingWrapper != null)
                return existingWrapper;

            this.propCollectionHash.Add(newWrapper, newWrapper);

            return newWrapper;
        }


        /// <summary>
        /// Called from the object's Dispose method.
        /// </summary>
        protected override void OnDispose()
        {
            // Drops the cache; the wrappers in it are not disposed here.
            this.propCollectionHash = null;
        }
    }
}
