/*
 * Copies public state from one object to another by reflection, and appends one list's items to
 * another. The object overload reads the public properties and fields of the source's runtime type
 * and assigns them on the target, so the target must be of that type or derive from it, or
 * SetValue throws.
 */
using System;
using System.Reflection;
using System.Collections.Generic;

namespace TorroVan.Tools
{
    public static class ObjectCloner
    {
        public static void Clone<T>(T Source, T Target)
        {
            Type type = Source.GetType();
            PropertyInfo[] propertyInfos = type.GetProperties();
            FieldInfo[] fieldInfos = type.GetFields();

            foreach (PropertyInfo propertyInfo in propertyInfos)
            {
                if (propertyInfo.CanWrite)
                {
                    propertyInfo.SetValue(Target, propertyInfo.GetValue(Source, null), null);
                }
            }

            foreach (FieldInfo fieldInfo in fieldInfos)
            {
                fieldInfo.SetValue(Target, fieldInfo.GetValue(Source));
            }
        }

        /// <summary>
        /// Target is not cleared first, so its existing entries stay ahead of the appended ones,
        /// and the items are added in Source's enumeration order.
        /// </summary>
        public static void Clone<T>(IList<T> Source, IList<T> Target)
        {
            if (Source == null)
            {
                throw new ArgumentNullException("Source");
            }

            if (Target == null)
            {
                throw new ArgumentNullException("Target");
            }

            foreach (T entry in Source)
            {
                Target.Add(entry);
            }
        }
    }
}
