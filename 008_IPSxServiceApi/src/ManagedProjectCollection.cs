/*
 * Holds the managed projects under one node of a hierarchical tree. It loads them from XML, writes
 * them back, and merges a freshly fetched collection into this one. Read and Write mirror each
 * other around a ManagedProjects element. Update matches projects by identity and moves them in or
 * out only by assigning their Parent.
 */
using IPSxCore;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Windows;
using System.Xml;

namespace IPSxServiceApi
{
   [CollectionDataContract(IsReference = true)]
   public class ManagedProjectCollection : HierarchicalDataCollection<ManagedProject>
   {
      /// <summary>
      /// Shared by the Except and Intersect calls in Update, so all three sets agree on which
      /// projects count as the same.
      /// </summary>
      private readonly ProjectIdComparer _comparer = new ProjectIdComparer();

      public override string DisplayName
      {
         get
         {
            return WPFLocalizeExtension.Engine.Babl.GetString("Projects");
         }
      }

      public override System.Windows.Media.ImageSource Icon
      {
         get
         {
            // TryFindResource gives null instead of throwing when the key is absent, so Icon can
            // be null.
            return Application.Current.TryFindResource("ProjectsSmallImage") as System.Windows.Media.ImageSource;
         }
      }

      public ManagedProjectCollection()
      {
      }

      public ManagedProjectCollection(XmlReader xml, IHierarchicalData parent)
      {
         // Children are read before Parent is assigned; a null reader skips reading and leaves the
         // collection empty.
         if (xml != null)
            this.Read(xml);
         this.Parent = parent;
      }

      public ManagedProjectCollection(IHierarchicalData parent)
         : this(null, parent)
      {
      }

      public void Read(XmlReader xml)
      {
         // The starting depth marks the element the reader sits on, and the loop ends once the
         // reader leaves that subtree or the input runs out.
         int depth = xml.Depth;
         do
         {
            if (xml.NodeType == XmlNodeType.Element && xml.Name.Equals("ManagedProject", StringComparison.InvariantCultureIgnoreCase))
               new ManagedProject(xml, this);
         }
         while (xml.Read() && xml.Depth > depth);
      }

      public void Update(ManagedProjectCollection other, HierarchicalDataCollection<ManagedProject>.OnDelete onDelete)
      {
         // Snapshots are taken first so the lazy Except and Intersect queries run over fixed
         // arrays while the Parent assignments below change membership. Example by Id: current {A,
         // B}, other {B, C} gives A removed, B updated, C added.
         ManagedProject[] otherProjects = other.ToArray();
         ManagedProject[] currentProjects = this.ToArray();
         IEnumerable<ManagedProject> removedProjects = currentProjects.Except(otherProjects, this._comparer);
         IEnumerable<ManagedProject> addedProjects = otherProjects.Except(currentProjects, this._comparer);
         IEnumerable<ManagedProject> commonProjects = otherProjects.Intersect(currentProjects, this._comparer);
         foreach (ManagedProject managedProject in removedProjects)
         {
            onDelete?.Invoke(managedProject);
            managedProject.Parent = null;
            this.OnPropertyChanged("Children");
         }
         foreach (ManagedProject projectCommon in commonProjects)
         {
            // Intersect yields the incoming instances, so the current instance with the same Id is
            // looked up and updated in place.
            ManagedProject currentProject = currentProjects.FirstOrDefault(t => t.Id == projectCommon.Id);
            if (currentProject != null)
               currentProject.Update(projectCommon, onDelete == null ? null : new ManagedProject.OnDelete(onDelete.Invoke));
         }
         foreach (ManagedProject managedProject in addedProjects)
         {
            // Added projects are the incoming instances themselves, re-parented to this collection
            // rather than copied.
            managedProject.Parent = this;
            this.OnPropertyChanged("Children");
         }
      }

      internal void Write(XmlWriter xml)
      {
         xml.WriteStartElement("ManagedProjects");
         foreach (ManagedProject managedProject in this)
            managedProject.Write(xml);
         xml.WriteEndElement();
      }
   }
}
