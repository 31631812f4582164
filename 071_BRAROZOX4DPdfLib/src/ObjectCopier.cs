namespace BRAROZO.X4D.PdfLib
{
	using System;

	using System.Collections.Generic;
	using System.Linq;
    
	internal static class ObjectCopier
	{
		/// <summary>
		/// Perform a deep copy of the object via reflection.
		/// </summary>
		/// <typeparam name="T">The type of object being copied.</typeparam>
		/// <param name="source">The object instance to copy.</param>
		/// <returns>A deep copy of the object.</returns>
		internal static T Clone<T>(T source)
		{
            return HCloner.DeepCopy<T>(source);
		}
        internal class HCloner
        {
            internal static T DeepCopy<T>(T obj)
            {
                if (obj == null)
                    throw new ArgumentNullException("Object cannot be null");
                return (T)Process(obj, new Dictionary<object, object>());
            }
            
            /// <summary>
            /// circular maps each original reference to its copy. Shared references stay shared in
            /// the copy, and cycles end instead of recursing forever.
            /// </summary>
            static object Process(object obj, Dictionary<object, object> circular)
            {
                if (obj == null)
                    return null;
                Type type = obj.GetType();
                // Strings and value types are returned as they are. Reference fields inside a
                // struct are therefore shared with the source.
                if (type.IsValueType || type == typeof(string))
                {
                    return obj;
                }
                else if (type.IsArray)
                {
                    if (circular.ContainsKey(obj))
                    {
                        return circular[obj];
                    }
                    // Drops the trailing two characters: "System.Int32[]" gives "System.Int32".
                    string typeName = type.FullName.Substring(0, type.FullName.Length - 2);
                    Type elementType = Type.GetType(string.Concat(typeName, ", ",
                       type.Assembly.FullName));
                    var array = obj as Array;
                    Array copied = Array.CreateInstance(elementType, array.Length);
                    // Registered before the elements are copied, so an element pointing back at
                    // this array gets the copy.
                    circular[obj] = copied;
                    for (int i = 0; i < array.Length; i++)
                    {
                        var elementValue = array.GetValue(i);
                        object copy = null;
                        if (elementValue != null && circular.ContainsKey(elementValue))
                        {
                            copy = circular[elementValue];
                        }
                        else
                        {
                            copy = Process(elementValue, circular);
                        }
                        copied.SetValue(copy, i);
                    }
                    return Convert.ChangeType(copied, obj.GetType());
                }
                else if (type.IsClass)
                {
                    if (circular.ContainsKey(obj))
                    {
                        return circular[obj];
                    }
                    // No constructor runs; all state comes from the copied fields.
                    object toret = System.Runtime.Serialization.FormatterServices.GetUninitializedObject(obj.GetType());
                    // Registered before the fields are walked, so a cycle back to this object
                    // resolves to the copy.
                    circular[obj] = toret;
                    System.Reflection.FieldInfo[] fields = type.GetFields(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
                    foreach (System.Reflection.FieldInfo field in fields)
                    {
                        object fieldValue = field.GetValue(obj);
                        if (fieldValue == null)
                            continue;
                        object fieldClone = circular.ContainsKey(fieldValue) ? circular[fieldValue] : Process(fieldValue, circular);
                        field.SetValue(toret, fieldClone);
                    }
                    return toret;
                }
                else
                    throw new ArgumentException("Unknown type");
            }
        }
		}
}
