/*
 * Stores one configuration value with a name, value type, mandatory flag and optional
 * alternatives, keeping a current value beside a committed one so edits can be committed or rolled
 * back. Equality and hashing go by name only. Values persist to a DNode as a BinaryFormatter blob
 * plus a readable string, and are read back with type lookup across the loaded assemblies. A
 * DirectoryInfo on a mapped network drive is converted to its UNC path when assigned.
 */
namespace BRAROZO.X4D.Import.Configuration {
    using System;
    using System.CodeDom;
    using System.Collections.Generic;
    using System.IO;
    using System.Management;
    using System.Runtime.Serialization.Formatters.Binary;
    using Zendelor.LibDGraph2.Interop;


    /// <summary>
    ///Eigenschaft
    ///</summary>
    public class Property {
        private object CurrentValue;
        private object _CommittedValue;
        private bool mIsMandatory;
        private Type mValueType;
        private InternationalizedString mName;
        private List<string> mAlternatives;
        /// <summary>
        /// Taken from the static counter on construction, so each new instance gets the next
        /// number; Assign overwrites it with the source's ID.
        /// </summary>
        private int PropId = 0;
        private static int PropCounter = 0;

        public Property(string name, Type valueType, bool isMandatory, Dictionary<string, string> displayNames, List<string> Alternatives = null, object defaultValue = null)
            : this((InternationalizedString)null, valueType, isMandatory, Alternatives, defaultValue) {
            mName = new InternationalizedString(name, displayNames);
        }

        public Property(InternationalizedString name, Type valueType, bool isMandatory = false, List<string> Alternatives = null, object defaultValue = null) {
            mName = name;
            mIsMandatory = isMandatory;
            ValueType = valueType;
            mAlternatives = Alternatives;
            CurrentValue = defaultValue;
            _CommittedValue = defaultValue;
            PropCounter++;
            PropId = PropCounter;
        }

        /// <summary>
        /// All fields except the ID come from the node; current and committed values start out
        /// equal.
        /// </summary>
        public Property(DNode Source) {
            CurrentValue = LoadFromDNode(Source);
            _CommittedValue = CurrentValue;
            PropCounter++;
            PropId = PropCounter;
        }

        public int ID {
            get { return PropId; }
        }

        public bool IsMandatory {
            get { return mIsMandatory; }
            set { mIsMandatory = value; }
        }

        /// <summary>
        /// Backslashes are doubled first so the escape added for a quote is not doubled again, e.g.
        /// a'b becomes a\'b.
        /// </summary>
        private static string EscapeWql(string value) {
            return value.Replace("\\", "\\\\").Replace("'", "\\'");
        }

        /// <summary>
        /// Looks up the drive letter (the first two characters, e.g. Z:) in the WMI network
        /// connections and joins the first match's remote name with the rest of the path. For
        /// example, Z:\Data with remote name \\srv\share gives \\srv\share\Data. With no match it
        /// returns an empty string.
        /// </summary>
        private string ConvertLocalFolderPathToIPBasedUNCPath(string localFolderName) {
            string uncPath = string.Empty;
            ManagementObjectSearcher searcher = new ManagementObjectSearcher("SELECT RemoteName FROM Win32_NetWorkConnection WHERE LocalName = '" + EscapeWql(localFolderName.Substring(0, 2)) + "'");
            ManagementObjectCollection connections = searcher.Get();
            if (connections.Count != 0) {
                foreach (ManagementObject connection in connections) {
                    string remoteName = connection["RemoteName"] as string;
                    uncPath = remoteName + localFolderName.Substring(2);
                    return uncPath;
                }
            }
            return uncPath;
        }

        public Type ValueType {
            get { return mValueType; }
            set {
                // LoadFromDNode relies on this throw to fall back to String when no type is found.
                if (value == null) {
                    throw new InvalidOperationException("ValueType must not be null");
                }
                mValueType = value;
            }
        }

        public string Name {
            get { return mName.MasterString; }
            set { mName.MasterString = value; }
        }

        public InternationalizedString InternationalizedName {
            get { return mName; }
            set { mName = value; }
        }

        public List<string> Alternatives {
            get { return mAlternatives; }
            internal set { mAlternatives = value; }
        }

        /// <summary>
        /// Hashing and Equals both use the name alone, so two instances with the same name count as
        /// equal while == still compares references.
        /// </summary>
        public override int GetHashCode() {
            return mName.GetHashCode();
        }

        public override bool Equals(object obj) {
            Property other = obj as Property;
            if (other == null) return false;
            return mName.Equals(other.mName);
        }

        public string getDisplayName(string Language) {
            return mName.GetTranslationByLanguage(Language);
        }

        internal static byte[] ObjectToByteArray(object _Object) {
            // Null becomes an empty array; SaveAsDNode writes a value blob only for non-null
            // values.
            if (_Object == null) return new byte[0];
            MemoryStream stream = new MemoryStream();
            BinaryFormatter formatter = new BinaryFormatter();
            formatter.Serialize(stream, _Object);
            return stream.ToArray();
        }

        internal static object ObjectFromByteArray(byte[] toDeserialize) {
            MemoryStream stream = new MemoryStream(toDeserialize);
            BinaryFormatter formatter = new BinaryFormatter();
            return formatter.Deserialize(stream);
        }

        public virtual void SaveAsDNode(DNode node) {
            mName.SaveAsDNode(node.CreateDescendant("Name"));
            node.set_Attribute("IsMandatory", IsMandatory ? "1" : "0");
            // The current value is saved, not the committed one. The IsNull flag tells
            // LoadFromDNode whether to read a blob.
            if (Value == null) {
                node.set_Attribute("IsNull", "1");
            } else {
                node.set_Attribute("IsNull", "0");
                byte[] data = ObjectToByteArray(Value);
                node.CreateDescendant("Value").SetValueBlob(ref data);
                node.CreateDescendant("Value_as_string").SetValueString(Value.ToString());
            }
            node.CreateDescendant("ValueType").SetValueString(ValueType.FullName);
        }

        private object LoadFromDNode(DNode node) {
            object value = null;
            try {
                string typeName = node.GetDescendant("ValueType").GetValueString();
                // Type.GetType on a name that is not assembly-qualified searches only the calling
                // assembly and mscorlib, so every loaded assembly is tried next.
                Type type = Type.GetType(typeName);
                if (type == null) {
                    CodeTypeReference typeReference = new CodeTypeReference(typeName);
                    foreach (System.Reflection.Assembly assembly in AppDomain.CurrentDomain.GetAssemblies()) {
                        type = assembly.GetType(typeName);
                        if (type != null) break;
                    }
                }
                ValueType = type;
            } catch (Exception) {
                // An unresolved type reaches here through the null check in the ValueType setter.
                ValueType = Type.GetType("System.String");
            }
            try {
                string mandatory = node.get_Attribute("IsMandatory");
                // "1" becomes true; a missing or non-numeric attribute becomes false.
                mIsMandatory = Convert.ToBoolean(Convert.ToInt32(mandatory));
            } catch (Exception) {
                mIsMandatory = false;
            }
            try {
                if (node.get_Attribute("IsNull") == "0") {
                    // A failed deserialization is swallowed and leaves the value null.
                    value = ObjectFromByteArray(node.GetDescendant("Value").GetValueBlob());
                }
            } catch (Exception) {
            }
            mName = InternationalizedString.LoadFromDNode(node.GetDescendant("Name"));
            return value;
        }

        public object CommittedValue {
            get { return _CommittedValue; }
        }

        internal bool Committed {
            // Compares references, so a boxed value assigned again is a new object and counts as
            // uncommitted.
            get { return CurrentValue == _CommittedValue; }
        }

        public void Commit() {
            _CommittedValue = CurrentValue;
        }

        public void RollBack() {
            CurrentValue = _CommittedValue;
        }

        public object Value {
            get { return CurrentValue; }
            set {
                CurrentValue = value;
                // Only DirectoryInfo values with a drive-letter path, such as C:\x, are checked;
                // UNC paths and shorter paths are kept as given.
                DirectoryInfo directory = value as DirectoryInfo;
                if (directory == null) return;
                string path = directory.FullName;
                if (path.StartsWith("\\\\")) return;
                if (path.Length < 2) return;
                if (path.Substring(1, 1) != ":") return;
                string uncPath = ConvertLocalFolderPathToIPBasedUNCPath(path);
                // A drive with no network mapping yields an empty string and keeps the local path.
                if (!string.IsNullOrEmpty(uncPath)) CurrentValue = new DirectoryInfo(uncPath);
            }
        }

        /// <summary>
        /// Copies every field, including the ID. The name and alternatives list are shared with the
        /// source rather than copied.
        /// </summary>
        public void Assign(Property Source) {
            _CommittedValue = Source._CommittedValue;
            CurrentValue = Source.CurrentValue;
            mIsMandatory = Source.mIsMandatory;
            mAlternatives = Source.mAlternatives;
            mName = Source.mName;
            mValueType = Source.mValueType;
            PropId = Source.PropId;
        }
    }
}
