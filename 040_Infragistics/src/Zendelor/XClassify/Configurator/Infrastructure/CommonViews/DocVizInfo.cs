/*
 * Defines a shared base for document-visualisation info objects that the command framework reads
 * to decide which context-dependent commands apply. Derived classes fill the protected fields, and
 * this class exposes them as read-only properties. Derived classes also raise the
 * RefreshCommandStates event through the protected delegate. Document and image context are
 * reported as available unconditionally, while bounding-box, class and word context depend on what
 * the derived class has set.
 */
using System;

using Microsoft.Practices.CompositeUI;

using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews {
    public abstract class DocVizInfo : IDocVizInfo {
        /// <summary>
        /// Backing delegate for the explicitly implemented RefreshCommandStates event; it is
        /// protected so derived classes can invoke the subscribed handlers directly.
        /// </summary>
        protected EventHandler<DocVizContextActionEventArgs> _refreshCommandStates;

        //---Common data members---------------------------------------------------
        protected WorkItem _workItem; // Must be protected for access by derived classes
        protected UIExtensionSite _uiExtensionSite; // Must be protected for access by derived classes
        protected string _contextName; // Must be protected for access by derived classes
        /// <summary>
        /// These three flags default to false until a derived class sets them; the matching
        /// properties only echo them.
        /// </summary>
        protected bool _bbBoxContextAvailable;
        protected bool _classContextAvailable;
        protected bool _wordContextAvailable;


        /// <summary>
        /// Implemented explicitly, so subscribers must go through the IDocVizInfo interface; add
        /// and remove simply combine into or remove from the protected delegate.
        /// </summary>
        event EventHandler<DocVizContextActionEventArgs> IDocVizInfo.RefreshCommandStates {
            add { _refreshCommandStates += value; }
            remove { _refreshCommandStates -= value; }
        }

        public WorkItem WorkItem {
            get {
                WorkItem ret = _workItem;

                return (ret);
            }
        }

        public UIExtensionSite UIExtensionSite {
            get {
                UIExtensionSite ret = _uiExtensionSite;

                return (ret);
            }
        }

        public string ContextName {
            get {
                string ret = _contextName;

                return (ret);
            }
        }

        public bool BBoxContextAvailable {
            get {
                bool ret = _bbBoxContextAvailable;

                return (ret);
            }
        }

        public bool ClassContextAvailable {
            get {
                bool ret = _classContextAvailable;

                return (ret);
            }
        }

        /// <summary>
        /// Hard-coded to true, unlike the flag-backed properties, so document context never depends
        /// on derived-class state.
        /// </summary>
        public bool DocumentContextAvailable {
            get {
                bool ret = true;

                return (ret);
            }
        }

        /// <summary>
        /// Also hard-coded to true, like DocumentContextAvailable.
        /// </summary>
        public bool ImageContextAvailable {
            get {
                bool ret = true;

                return (ret);
            }
        }

        public bool WordContextAvailable {
            get {
                bool ret = _wordContextAvailable;

                return (ret);
            }
        }
    }
}
