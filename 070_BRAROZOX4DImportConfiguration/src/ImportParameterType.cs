/*
 * Describes the type of an import parameter and converts it to and from a pipe-separated string.
 * Every instance registers itself by type name in a static registry on construction. Deserialize
 * and GetEnumerationType return the registered instance for a known name instead of building a new
 * one. Enumeration types append their key/value pairs to the base text; unknown names are rebuilt
 * by reflection on a nested class and then filled by _Deserialize.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace BRAROZO.X4D.Import.Configuration
{
    public class ImportParameterType
    {
        string _typename;

        /// <summary>
        /// Created during static initialization, so these built-in types are registered before any
        /// lookup.
        /// </summary>
        public static ImportParameterType Boolean = new ImportParameterType("boolean");
        public static ImportParameterType Int = new ImportParameterType("int");
        public static ImportParameterType Real = new ImportParameterType("real");
        public static ImportParameterType String = new ImportParameterType("string");
        public static ImportParameterType DateTime = new ImportParameterType("datetime");
        public static ImportParameterType FileSystemPath = new ImportParameterType("fspath");

        public abstract class ImportParameterEnumerationType : ImportParameterType
        {
            string enumname;
            public abstract Dictionary<int, string> Values { get; }
            public string EnumName { get { return enumname; } }

            internal ImportParameterEnumerationType(string enumname) : base(enumname)
            {
                this.enumname = enumname;
            }
        }

        public class ImportParameterSimpleEnumerationType : ImportParameterEnumerationType
        {
            Dictionary<int, string> values;

            public override Dictionary<int, string> Values { get { return values; } }

            /// <summary>
            /// Deserialize finds this single-string constructor by reflection. It leaves values
            /// null until _Deserialize fills them.
            /// </summary>
            internal ImportParameterSimpleEnumerationType(string enumname) : base(enumname) { }
            internal ImportParameterSimpleEnumerationType(string enumname, Dictionary<int, string> values)
                : this(enumname)
            {
                this.values = values;
            }

            /// <summary>
            /// Each pair is written as key|length|value| so the value may itself contain pipes; for
            /// enum color with {1: red} the text is
            /// ImportParameterSimpleEnumerationType|color|1|3|red|.
            /// </summary>
            public override string Serialize()
            {
                StringBuilder retVal = new StringBuilder();
                retVal.Append(base.Serialize());
                foreach (KeyValuePair<int, string> pair in Values)
                {
                    retVal.Append(pair.Key).Append("|").Append(pair.Value.Length).Append("|").Append(pair.Value).Append("|");
                }
                return retVal.ToString();
            }

            protected override void _Deserialize(string t)
            {
                values = new Dictionary<int, string>();
                while (t.Length > 0)
                {
                    int enumdef = t.IndexOf("|");
                    int length = t.IndexOf("|", enumdef + 1);
                    string keystr = t.Substring(0, enumdef);
                    int key = Int32.Parse(keystr);
                    string lengthstr = t.Substring(enumdef + 1, length - enumdef - 1);
                    int enumLength = Int32.Parse(lengthstr);
                    string value = t.Substring(length + 1, enumLength);
                    // Skips the value and its closing pipe. With 1|3|red| the first pipe is at 1
                    // and the second at 3, so the value is red and the rest starts at 3+3+2=8,
                    // which is empty.
                    t = t.Substring(length + enumLength + 2);

                    values[key] = value;
                }
            }
        }

        public virtual string Serialize()
        {
            return GetType().Name + "|" + _typename + "|";
        }

        protected virtual void _Deserialize(string t)
        {
        }

        /// <summary>
        /// Reads the class name and type name from the first two fields; the remainder is enum
        /// data. A registered type name wins and its data is ignored. Otherwise a nested class of
        /// that name is created, which registers it, and the data is parsed. A class name that is
        /// not a nested type throws.
        /// </summary>
        public static ImportParameterType Deserialize(string str)
        {
            int typedef = str.IndexOf("|");
            int typeLength = str.IndexOf("|", typedef + 1);
            string data = str.Substring(typeLength + 1);

            string classname = str.Substring(0, typedef);
            string typename = str.Substring(typedef + 1, typeLength - typedef - 1);

            ImportParameterType retVal = null;
            if (typeRegistry.ContainsKey(typename))
            {
                retVal = typeRegistry[typename];
            }
            else
            {
                Type importType = System.Reflection.Assembly.GetExecutingAssembly().GetType(typeof(ImportParameterType).FullName + "+" + classname, true);
                retVal = (ImportParameterType)importType.GetConstructor(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic, null, new Type[] { typeof(string) }, null).Invoke(new object[] { typename });
                retVal._Deserialize(data);
            }
            return retVal;
        }

        /// <summary>
        /// Registration overwrites, so a later type with the same name replaces the earlier one in
        /// the registry.
        /// </summary>
        private ImportParameterType(string typename)
        {
            _typename = typename;
            RegisterType(typename, this);
        }

        private void RegisterType(string typename, ImportParameterType type)
        {
            if (typeRegistry == null)
                typeRegistry = new Dictionary<string, ImportParameterType>();

            typeRegistry[typename] = type;
        }

        /// <summary>
        /// A known name returns the registered type, and the given values are ignored.
        /// </summary>
        public static ImportParameterType GetEnumerationType(string enumname, Dictionary<int, string> values)
        {
            if (typeRegistry != null &&
                typeRegistry.ContainsKey(enumname))
            {
                return typeRegistry[enumname];
            }

            return new ImportParameterSimpleEnumerationType(enumname, values);
        }

        public static ImportParameterType GetEnumerationType(string enumname, params object[][] foo)
        {
            Dictionary<int, string> values = new Dictionary<int, string>();
            foreach (object[] kv in foo)
            {
                // Each inner array is {int key, value}; a non-int key makes .Value throw
                // InvalidOperationException.
                int k = (kv[0] as int?).Value;
                string v = kv[1].ToString();
                values[k] = v;
            }
            return GetEnumerationType(enumname, values);
        }

        /// <summary>
        /// Has no initializer: the static fields above run first and create it through
        /// RegisterType. An initializer here would run after them and discard those registrations.
        /// </summary>
        private static Dictionary<string, ImportParameterType> typeRegistry;
    }
}
