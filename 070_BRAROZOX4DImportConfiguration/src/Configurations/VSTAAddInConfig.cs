/*
 * Configures an import channel driven by a VSTA add-in whose own properties come from the system
 * project's configuration rather than from fixed fields. Setting the add-in, loading from a node
 * or rolling back each calls JustifyProperties, which reads the add-in's property definitions and
 * passes them to the base overload. Editors are then told to re-query GetAllowedProperties.
 * AvailableVSTAAddins lists the add-ins offered for import.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BRAROZO.X4D.Import.Configuration;
using Zendelor.LibDGraph2.Interop;
using System.Collections.ObjectModel;
using Zendelor.DCID.Interop;

namespace BRAROZO.X4D.Import.Configuration.Configurations
{
    public class VSTAAddInConfig : BasicConfiguration
    {
        /// <summary>
        /// Name of the custom node in the system project that holds per-add-in property
        /// definitions.
        /// </summary>
        protected const string CNBase = "VSTAImport";

        public readonly Property addin = new Property("Import_VSTA_Addin", typeof(string), true, null, null, null);

        public VSTAAddInConfig(string NodeId) : this(NodeId, null) { }
        public VSTAAddInConfig() : this(null, null) { }

        public VSTAAddInConfig(string NodeId, object InitializationParameter)
            : base(NodeId, InitializationParameter)
        {
            // Replaces the inherited DeleteMode with one limited to SimpleDeleteMode values. An
            // initialization parameter, when given, becomes the add-in name and is committed at
            // once.
            DeleteMode = new Property("Import_CommonProperties_DeleteMode", typeof(SimpleDeleteMode), true, null, null, SimpleDeleteMode.DeleteNever);


            if (InitPar == null)
                return;

            SetPropertyValue(addin, InitPar);
            Commit();

        }


        /// <summary>
        /// Does nothing unless an add-in is set and a handler with a system project is available,
        /// so calls made before that are no-ops.
        /// </summary>
        private void JustifyProperties()
        {
            if (addin == null)
                return;
            if (addin.Value == null)
                return;
            string AddIn = addin.Value.ToString();
            if (AddIn == null)
                return;

            if (Handler == null)
                return;
            if (Handler.SystemProjectCID == null)
                return;

            List<Property> l = LoadPropertiesFromSystemProject(AddIn);

            JustifyProperties(l);
        }



        internal override void LoadFromDNode(Zendelor.LibDGraph2.Interop.DNode node)
        {
            base.LoadFromDNode(node);
            // Re-points the DeleteMode field at the instance stored in _properties under its name,
            // so later reads and writes reach the loaded property rather than the one built in the
            // constructor.
            DeleteMode = _properties[DeleteMode.Name];
            JustifyProperties();
        }

        public static ChannelScope ChannelScope { get { return ChannelScope.Global | ChannelScope.PerApplication; } }

        public override ICollection<Property> GetAllowedProperties(bool DetailedView)
        {

            // Expects the base to return a List<Property>; any other collection type makes this
            // cast throw.
            List<Property> l = (List<Property>)base.GetAllowedProperties(DetailedView);

            if (l.Contains(addin))
                l.Remove(addin);

            List<Property> l2 = new List<Property>();

            // Unlike the file-based channels, the compact view holds no ImportPath.
            l2.Add(Enabled);
            l2.Add(AutoRun);
            l2.Add(MapId);

            if (DetailedView)
            {
                // The Import_CommonProperties_ filter drops the base's shared entries, including
                // DeleteMode, so they can be re-added below in a fixed order without duplicates.
                foreach (Property p in l)
                    if (!p.Name.Contains("Import_CommonProperties_"))
                        l2.Add(p);

                l2.Add(DeleteMode);
                if ((DeleteMode)DeleteMode.Value == Configurations.DeleteMode.DeleteMinAge)
                    l2.Add(DeletionSchedule);
                l2.Add(Priority);
                l2.Add(ProcesssInfo);
                l2.Add(BatchProperties);
                l2.Add(IgnoreDocText);
                l2.Add(UseVariablePDFFormat);
            }

            return l2;
        }


        /// <summary>
        /// Finds the descendant named after the add-in under the VSTAImport node and builds a
        /// Property from each Property descendant that has attributes. A missing node gives an
        /// empty list.
        /// </summary>
        private List<Property> LoadPropertiesFromSystemProject(string AddInName)
        {
            List<Property> l2 = new List<Property>();
            Zendelor.DCID.Interop.CID CID = Handler.SystemProjectCID;

            DGraph g = CID.BaseConfiguration.get_CustomNode(CNBase);
            if (g == null)
                return l2;

            DNode n = g.Root.GetDescendant(AddInName);
            if (n == null)
                return l2;
            var l = n.GetDescendants("Property");
            if ((l != null) && (l.Count > 0))
            {

                for (int i = 0; i < l.Count; i++)
                {
                    DNode node = (DNode)l[i];
                    if (node.AttributeCount > 0)
                    {
                        Property p = new Property(node);
                        l2.Add(p);
                    }
                }
            }

            return l2;
        }

        public override void SetPropertyValue(Property p, object v)
        {
            base.SetPropertyValue(p, v);
            if (p == addin)
            {
                JustifyProperties();
                FireAllowdPropertiesChanges();
            }
        }

        /// <summary>
        /// After the base reverts values the add-in may differ, so its properties are reloaded and
        /// editors refreshed.
        /// </summary>
        public override void RollBack()
        {
            base.RollBack();
            JustifyProperties();
            FireAllowdPropertiesChanges();
        }

        /// <summary>
        /// Keeps add-ins whose first Roles child has a Name containing import in any letter case.
        /// Returns an empty list when no system project is known.
        /// </summary>
        public static ReadOnlyCollection<string> AvailableVSTAAddins
        {
            get
            {
                List<string> l = new List<string>();
                Zendelor.DCID.Interop.CID CID = ConfigurationHandling.pSystemProjectCID;
                if (CID != null)
                {
                    DGraph g = CID.BaseConfiguration.get_CustomNode("VSTA");
                    DNodeCollection l2 = null;
                    if (g != null)
                        l2 = g.GetDescendant("AddIns").GetDescendants("AddIn");
                    if ((l2 != null) && (l2.Count > 0))
                    {
                        for (int i = 0; i < l2.Count; i++)
                        {
                            DNode n = (DNode)l2[i];
                            if (n.Children.Count > 0)
                            {
                                if (((DNode)n.GetDescendant("Roles").Children[0]).GetDescendant("Name").GetValueString().ToLower().Contains("import"))
                                    l.Add(n.GetDescendant("Name").GetValueString());
                            }

                        }
                    }
                }
                return l.AsReadOnly();
            }
        }

        public static string TypeDisplayName { get { return "Import_VSTA-scripted '{0}' channel"; } }
    }
}
