/*
 * Deep-copies an object graph by reflection. Clone hands off to DeepCopy, which creates one
 * identity-keyed map from each original to its copy and passes that map through every recursive
 * Process call. Process returns value types and strings as they are, rebuilds arrays element by
 * element, and rebuilds class instances field by field. It records each new copy in the map before
 * filling it, so shared references stay shared and cycles end at the copy already made.
 */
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
                // A null root is rejected, though null fields and elements inside the graph are
                // copied as null.
                if (obj == null)
                    throw new ArgumentNullException("Object cannot be null");
                return (T)Process(obj, new Dictionary<object, object>(new ReferenceComparer()));
            }

            /// <summary>
            /// Compares by identity, so originals that override Equals or GetHashCode are still
            /// tracked with one entry per instance.
            /// </summary>
            private sealed class ReferenceComparer : IEqualityComparer<object>
            {
                public new bool Equals(object x, object y)
                {
                    return ReferenceEquals(x, y);
                }

                public int GetHashCode(object obj)
                {
                    return System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(obj);
                }
            }
            
            static object Process(object obj, Dictionary<object, object> circular)
            {
                if (obj == null)
                    return null;
                Type type = obj.GetType();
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
                    // The element type of the array: "System.Int32[]" gives "System.Int32".
                    Type elementType = type.GetElementType();
                    var array = obj as Array;
                    int[] lengths = new int[array.Rank];
                    for (int d = 0; d < array.Rank; d++)
                        lengths[d] = array.GetLength(d);
                    Array copied = Array.CreateInstance(elementType, lengths);
                    // Registered before the elements are copied, so an array that contains itself
                    // maps back to this copy.
                    circular[obj] = copied;
                    for (int i = 0; i < array.Length; i++)
                    {
                        // Turns the flat index into per-dimension indices, last dimension fastest:
                        // with lengths [2,3] and i=4, dimension 1 gets 4%3=1 and rest becomes 1,
                        // then dimension 0 gets 1%2=1, giving [1,1].
                        int[] indices = new int[array.Rank];
                        int rest = i;
                        for (int d = array.Rank - 1; d >= 0; d--)
                        {
                            indices[d] = rest % lengths[d];
                            rest /= lengths[d];
                        }
                        var elementValue = array.GetValue(indices);
                        object copy = null;
                        if (elementValue != null && circular.ContainsKey(elementValue))
                        {
                            copy = circular[elementValue];
                        }
                        else
                        {
                            copy = Process(elementValue, circular);
                        }
                        copied.SetValue(copy, indices);
                    }
                    return Convert.ChangeType(copied, obj.GetType());
                }
                else if (type.IsClass)
                {
                    if (circular.ContainsKey(obj))
                    {
                        return circular[obj];
                    }
                    // Creates the instance without running any constructor, so every field value
                    // comes from the copy loop below.
                    object toret = System.Runtime.Serialization.FormatterServices.GetUninitializedObject(obj.GetType());
                    circular[obj] = toret;
                    var fieldList = new List<System.Reflection.FieldInfo>();
                    // DeclaredOnly on each type up the base chain collects private fields of base
                    // classes too, each one once.
                    for (Type t = type; t != null; t = t.BaseType)
                        fieldList.AddRange(t.GetFields(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.DeclaredOnly));
                    System.Reflection.FieldInfo[] fields = fieldList.ToArray();
                    foreach (System.Reflection.FieldInfo field in fields)
                    {
                        object fieldValue = field.GetValue(obj);
                        // Null fields are skipped because the uninitialized copy already holds
                        // null there.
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
