using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using Zendelor.AddIn.DCore;

namespace Zendelor.AddIn
{
    /// <summary>A static class storing a list of COM objects references that are not released by the GC.
    /// <para>
    /// This class is used by the proxy library to hold references to wrapped COM objects 
    /// that shall not be released when their reference go out of scope. This has two reasons: First, COM objects
    /// are sometimes created as fields of simple types without any related pointer (like Long). On the other hand,
    /// these object have an unmanaged object reference in their creatio context. If a new COM call returns this
    /// integer value, a COM reference will be created automatically to reference this COM object.
    /// To prevent these implicit COM references from being freed these instanziated objects must be avoided to
    /// be freed by the GC. They are internally added to the WrapperList's list of COM objects.
    /// <para/>
    /// Second, the Message Sending and Receiving operations require temporary COM objects to be passed to the
    /// developer. Since the lifetime of such objects is very small (between the MessageSend and MessageReceive 
    /// operations), they could be freed by the GC when other threads are doing other work. This again will kill
    /// the DTCore run-time dispatcher, as it turned out. To avoid the temporary object's freeing, these objects
    /// are internally handed over to the WrapperList too.
    /// </para>
    /// </summary>
    public static class WrapperList
    {
        /// <summary>
        /// This list is shared by every caller in the process and lives until FreeWrapperList
        /// empties it. Entries are never removed one at a time.
        /// </summary>
        internal static List<Entry> WrapperToFree;

        static WrapperList()
        {
            WrapperToFree = new List<Entry>();
        }

        /// <summary>
        /// The same COM object may be added more than once. Each entry is released separately, so
        /// an object added twice is released twice.
        /// </summary>
        internal static void AddToList(object Obj, string Name)
        {
            // Name is only stored alongside the object. Nothing in this file reads it back.
            WrapperToFree.Add(new Entry(Obj, Name));
        }

        /// <summary>This function frees all COM objects that are stored in the internal wrapper object list.
        /// <para/>
        /// The wrapper list holds all COM objects references that must be freed explicitely. 
        /// This method decrements the reference counter
        /// of all the entries in the list, since the references have been incremented before by the COM 
        /// runtime dispatcher originally. This has two reasons: First, in very rare cases, COM objects have 
        /// been doubled since the .NET runtime dispatcher has adopted the reference counter at first, without
        /// notice that the COM call already had delivered a reference that points to an already instanziated
        /// COM object (of the same DTCore system)
        /// <para/>
        /// The second reason for this call is that the first reason has a special case: Object instantiated by
        /// the DCore's Classdescription object have to be created twice: A fake short-living instance has to 
        /// intanziated to the call The ClassDescription object's CreateClassDataObject method which will deliver
        /// an instance of a COM ClassDataObject - but not a *valid* one: It has no recent implementation object.
        /// To done so, a temporary instance pointing to a new COM reference must be created first, and a second
        /// correct .NET ClassDataObject must be created thereafter - but a new COM reference is asked for implicitely
        /// when the second .NET object is created, while the first instance is *not yet* decrementing the reference
        /// counter.
        /// </para></summary>
        static public void FreeWrapperList()
        {
            // Each entry gets exactly one ReleaseComObject call, which drops the runtime callable
            // wrapper's count by one. Wrappers of these objects still held elsewhere become
            // unusable once the count reaches zero.
            foreach (Entry entry in WrapperList.WrapperToFree)
            {
                // If a release throws, for example because the entry is not a COM object, the loop
                // stops there. The Clear below is then skipped and every entry stays in the list,
                // including those already released.
                Marshal.ReleaseComObject(entry.m_Obj);
            }
            // Clearing only after the loop ensures the list is not changed while it is being
            // enumerated.
            WrapperList.WrapperToFree.Clear();
        }
    }


    /// <summary>
    /// This holds one pending release for WrapperList: the COM object plus a descriptive name.
    /// </summary>
    internal class Entry
    {
        public object m_Obj;
        public string m_Name;

        public Entry(Object Obj, string Name)
        {
            m_Obj = Obj;
            m_Name = Name;
        }
    }


    /// <summary>This class provides static functionality for datatype conversions. This class is only visible internally in the proxy library.
    /// </summary>
    internal class Converter
    {
        /// <summary>
        /// Each type is a key, and the empty string values carry no meaning; the dictionary is used
        /// only for membership. The field is static but is filled by the instance constructor, so
        /// it stays null until a Converter has been constructed.
        /// </summary>
        private static Dictionary<Type, string>  m_AllowedObjectTypes;

        /// <summary>
        /// Every construction allocates a new dictionary and assigns it to the shared static field,
        /// replacing the previous contents.
        /// </summary>
        public Converter()
        {
            m_AllowedObjectTypes = new Dictionary<Type, string>();           //Put allowed object types into collection...
            m_AllowedObjectTypes.Add(typeof(Int16), "");
            m_AllowedObjectTypes.Add(typeof(Int32), "");
            m_AllowedObjectTypes.Add(typeof(Int64), "");
            m_AllowedObjectTypes.Add(typeof(UInt16), "");
            m_AllowedObjectTypes.Add(typeof(UInt32), "");
            m_AllowedObjectTypes.Add(typeof(UInt64), "");
            m_AllowedObjectTypes.Add(typeof(Single), "");
            m_AllowedObjectTypes.Add(typeof(Double), "");
            m_AllowedObjectTypes.Add(typeof(Decimal), "");
            m_AllowedObjectTypes.Add(typeof(System.DateTime), "");
            m_AllowedObjectTypes.Add(typeof(String), "");
            m_AllowedObjectTypes.Add(typeof(Boolean), "");
            m_AllowedObjectTypes.Add(typeof(Byte), "");
            m_AllowedObjectTypes.Add(typeof(Char), "");
            m_AllowedObjectTypes.Add(typeof(Int16[]), "");
            m_AllowedObjectTypes.Add(typeof(Int32[]), "");
            m_AllowedObjectTypes.Add(typeof(Int64[]), "");
            m_AllowedObjectTypes.Add(typeof(UInt16[]), "");
            m_AllowedObjectTypes.Add(typeof(UInt32[]), "");
            m_AllowedObjectTypes.Add(typeof(UInt64[]), "");
            m_AllowedObjectTypes.Add(typeof(Single[]), "");
            m_AllowedObjectTypes.Add(typeof(Double[]), "");
            m_AllowedObjectTypes.Add(typeof(Decimal[]), "");
            m_AllowedObjectTypes.Add(typeof(System.DateTime[]), "");
            m_AllowedObjectTypes.Add(typeof(string[]), "");
            m_AllowedObjectTypes.Add(typeof(Boolean[]), "");
            m_AllowedObjectTypes.Add(typeof(Byte[]), "");
            m_AllowedObjectTypes.Add(typeof(Char[]), "");
        }

        /// <summary>
        /// A null variant becomes an empty array, so callers can loop over the result without a
        /// null check. Any non-null input must be an object[], or the cast throws
        /// InvalidCastException.
        /// </summary>
        internal static String[] ConvertVariantToStringArray(object inObject)
        {
            string[] retVal;
            if (inObject == null)
            {
                return new string[0];
            }

            object[] cdObject;
            cdObject = (object[])inObject;
            retVal = new string[cdObject.Length];

            for (int i = 0; i < cdObject.Length; i++)
            {
                // Convert.ToString turns a null element into an empty string and formats other
                // values with the current culture. For example, the double 1.5 becomes "1,5" under
                // a culture that uses a decimal comma.
                retVal[i] = Convert.ToString(cdObject[i]);
            }

            return retVal;
        }

        /// <summary>
        /// As with the string version, null gives an empty array and non-null input must be an
        /// object[].
        /// </summary>
        internal static int[] ConvertVariantToIntArray(object inObject)
        {
            int[] retVal;
            if (inObject == null)
            {
                return new int[0];
            }
            if (inObject is int[]) return (int[])inObject;   // a SAFEARRAY of I4 arrives typed

            object[] cdObject;
            cdObject = (object[])inObject;
            retVal = new int[cdObject.Length];

            for (int i = 0; i < cdObject.Length; i++)
            {
                // Unboxing needs each element to be a boxed Int32 exactly. A boxed Int16 or Double
                // throws InvalidCastException rather than being converted.
                retVal[i] = (int)cdObject[i];
            }

            return retVal;
        }

        internal static bool[] ConvertVariantToBoolArray(object inObject)
        {
            bool[] retVal;
            if (inObject == null)
            {
                return new bool[0];
            }

            object[] cdObject;
            cdObject = (object[])inObject;
            retVal = new bool[cdObject.Length];

            for (int i = 0; i < cdObject.Length; i++)
            {
                // Each element must be a boxed Boolean. Integer 0/1 values are not accepted here;
                // ConvertCATIntToBoolean handles those.
                retVal[i] = (bool)cdObject[i];
            }

            return retVal;
        }

        /// <summary>
        /// Unlike the variant converters above, a null input yields null, not an empty array.
        /// Callers relying on "null means no value" keep that meaning.
        /// </summary>
        internal static object[] ConvertStringArrayToObjectArray(string[] inArr)
        {
            if (inArr == null)
            {
                return null;
            }

            object[] retArr = new object[inArr.Length];
            for (int i = 0; i < inArr.Length; i++)
            {
                retArr[i] = inArr[i];
            }
            return retArr;
        }

        /// <summary>
        /// A null type maps to ZeroValue, which ConvertVBVarTypeToType maps back to null, so the
        /// two methods round-trip null.
        /// </summary>
        internal static object ConvertTypeToVBVarType(Type type)
        {
            if (type == null)
            {
                return (int)EVBVariant.ZeroValue;
            }

            // The match is on FullName, so only the listed types are accepted. Int16, UInt32, Char
            // and most arrays throw below, even though the constructor lists them.
            switch (type.FullName)
            {
                case "System.Int32":
                    return (int)EVBVariant.Numeric32BitInteger;
                case "System.Int64":
                    return (int)EVBVariant.Numeric64BitInteger;
                case "System.Single":
                    return (int)EVBVariant.SinglePrecisionFloatingpoint;
                case "System.Double":
                    return (int)EVBVariant.DoublePrecisionFloatingpoint;
                case "System.Decimal":
                    return (int)EVBVariant.Currency;
                case "System.DateTime":
                    return (int)EVBVariant.DateOrTime;
                case "System.String":
                    return (int)EVBVariant.Text;
                case "System.Boolean":
                    return (int)EVBVariant.FalseOrTrue;
                case "System.Byte":
                    return (int)EVBVariant.Byte;
                case "System.Byte[]":
                    // This value must stay equal to the literal case in ConvertVBVarTypeToType so
                    // that byte[] round-trips between the two methods.
                    return 8209;                                                          //explicit number required to be correct...
                default:
                    throw new Exception("Invalid type (" + type.FullName + ") for VBVarType conversion");
            }
        }

        internal static System.Type ConvertVBVarTypeToType(object vbtype)
        {
            // The unboxing cast needs vbtype to be a boxed Int32. A boxed Int16 or Int64 throws
            // InvalidCastException before any case is reached.
            switch ((int)vbtype)
            {
                case (int)EVBVariant.ZeroValue:
                    return null;
                case (int)EVBVariant.Numeric32BitInteger:
                    return typeof(int);
                case (int)EVBVariant.Numeric64BitInteger:
                    return typeof(long);
                case (int)EVBVariant.SinglePrecisionFloatingpoint:
                    return typeof(float);
                case (int)EVBVariant.DoublePrecisionFloatingpoint:
                    return typeof(double);
                case (int)EVBVariant.Currency:
                    return typeof(decimal);
                case (int)EVBVariant.DateOrTime:
                    return typeof(System.DateTime);
                case (int)EVBVariant.Text:
                    return typeof(string);
                case (int)EVBVariant.FalseOrTrue:
                    return typeof(bool);
                case (int)EVBVariant.Byte:
                    return typeof(byte);
                // This must match the value returned for System.Byte[] in ConvertTypeToVBVarType.
                case 8209:         //Byte array - explicit number required to be correct...
                    return typeof(byte[]);
                default:
                    throw new Exception("Invalid VBVarType (" + (int)vbtype + ") for type conversion");
            }
        }

        /// <summary>
        /// The value is returned unchanged, with no check against m_AllowedObjectTypes.
        /// </summary>
        internal static object EnsureAllowedObjectType(object inObj)
        {
            return inObj;
        }

        /// <summary>
        /// Only the first element is read, so an empty array throws IndexOutOfRangeException.
        /// Non-object[] input throws InvalidCastException.
        /// </summary>
        internal static bool ConvertCATArrayIntToBoolean(Object inObject)
        {
            if (inObject == null)
            {
                throw new Exception("Object to convert is null");
            }

            Object[] arr = (object[])inObject;            //must be an array of object

            return ConvertCATIntToBoolean((int)arr[0]);
        }

        /// <summary>
        /// Returns element 0 only. Any further elements are ignored, and an empty array throws
        /// IndexOutOfRangeException.
        /// </summary>
        internal static int ConvertCATArrayIntToInt(Object inObject)
        {
            if (inObject == null)
            {
                throw new Exception("Object to convert is null");
            }

            Object[] arr = (object[])inObject;            //must be an array of object

            return (int)arr[0];
        }

        /// <summary>
        /// Only strictly positive values count as true. 1 gives true, while 0 and -1 both give
        /// false.
        /// </summary>
        internal static bool ConvertCATIntToBoolean(int value)
        {
            if (value > 0)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

    }
}
