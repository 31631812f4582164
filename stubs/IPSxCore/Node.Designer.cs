// Stands in for the product core IPSxCore: the node lookups of the designer's folder dialog and list view.
using System;
using System.Linq;

namespace IPSxCore
{
    public partial class Node
    {
        /// <summary>The child of that name (as a file system compares folder names, case ignored), or null.</summary>
        public Node TryGetChild(string name)
        {
            return Children.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.InvariantCultureIgnoreCase));
        }

        /// <summary>Whether the node is the last child of its parent.</summary>
        public bool IsLast()
        {
            var parent = Parent as Node;
            return parent == null || parent.Children.Count == 0 || ReferenceEquals(parent.Children[parent.Children.Count - 1], this);
        }
    }

    public partial class SettingsCollection
    {
        /// <summary>Moves the operation at from to the place to (the places of the list after the move).</summary>
        public void Move(int from, int to) { HierarchicalMove.Move(this, from, to); }
    }

    public partial class FieldDescriptorCollection
    {
        public void Move(int from, int to) { HierarchicalMove.Move(this, from, to); }
    }

    public partial class FieldCollection
    {
        public void Move(int from, int to)
        {
            var field = this[from];
            RemoveAt(from);
            Insert(Math.Min(to, Count), field);
        }
    }

    internal static class HierarchicalMove
    {
        public static void Move<T>(HierarchicalDataCollection<T> list, int from, int to) where T : class
        {
            var item = list[from];
            list.RemoveAt(from);
            list.Insert(Math.Min(to, list.Count), item);
        }
    }

    public static partial class SystemVariables
    {
        /// <summary>The folder of the project icons (its Main folder holds those the project properties panel offers).</summary>
        public static string IconsDirectory { get { return System.IO.Path.Combine(GetDataDir(), "Icons"); } }

        /// <summary>Whether the file can be opened for reading (not missing, locked or forbidden).</summary>
        public static bool CanRead(string path)
        {
            try { using (System.IO.File.OpenRead(path)) return true; }
            catch (Exception) { return false; }
        }
    }

    public partial class UserSettings
    {
        /// <summary>The user's achievements (first page type, first output type, …), each once.</summary>
        public System.Collections.Generic.HashSet<string> Achievements { get; } = new System.Collections.Generic.HashSet<string>();

        /// <summary>Marks the achievement reached; true the first time.</summary>
        public bool Achieve(string name) { return Achievements.Add(name); }
    }
}
