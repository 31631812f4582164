/*
 * Provides four argument classes and a reflection-based bridge for calling user-supplied
 * formatting, checking and training-ID routines. Each argument class carries a read-only input
 * plus one writable result whose setter also sets an internal m_Changed flag, so code in this
 * assembly can tell an assigned result from the untouched default. CExtLateFunc forwards calls by
 * name to whatever object is stored in ExtFunc, and LateBind reads a region template's precision
 * the same way. Names are matched case-insensitively at run time, so that object needs no
 * compile-time interface.
 */
using System;
using System.Runtime.InteropServices;

using Zendelor.DCID.Interop;
using Zendelor.DRID.Interop;
using dcore = Zendelor.DCore.Interop;

namespace DContextEngine
{
    /// <summary>
    /// Not exposed to COM.
    /// </summary>
    [ComVisible(false)]
    public class ValueFormatArgs
    {
        private readonly string m_InputString;
        private string m_FormatedString;
        /// <summary>
        /// False until FormatedString is assigned; assigning the same text, or an empty string,
        /// still sets it.
        /// </summary>
        internal bool m_Changed;

        public ValueFormatArgs(string InputString)
        {
            m_InputString = InputString;
            // FormatedString starts empty, so the m_Changed flag, not the text, shows whether a
            // result was assigned.
            m_FormatedString = "";
        }

        public string InputString
        {
            get
            {
                return m_InputString;
            }
        }

        public string FormatedString
        {
            get
            {
                return m_FormatedString;
            }
            set
            {
                m_FormatedString = value;
                m_Changed = true;
            }
        }
    }

    [ComVisible(false)]
    public class PreFormatArgs
    {
        private readonly string m_InputString;
        private string m_FormatedString;
        /// <summary>
        /// Same pattern as ValueFormatArgs: set by the FormatedString setter and, being internal,
        /// readable only inside this assembly.
        /// </summary>
        internal bool m_Changed;

        public PreFormatArgs(string InputString)
        {
            m_InputString = InputString;
            m_FormatedString = "";
            m_Changed = false;
        }

        public string InputString
        {
            get
            {
                return m_InputString;
            }
        }

        public string FormatedString
        {
            get
            {
                return m_FormatedString;
            }
            set
            {
                m_FormatedString = value;
                m_Changed = true;
            }
        }
    }

    [ComVisible(false)]
    public class CandidateCheckArgs
    {
        private readonly string m_Candidate;
        /// <summary>
        /// Defaults to false, so m_Changed is what separates an explicit false from one never
        /// assigned.
        /// </summary>
        private bool m_Result;
        internal bool m_Changed;

        public CandidateCheckArgs(string Candidate)
        {
            m_Candidate = Candidate;
        }

        public string Candidate
        {
            get
            {
                return m_Candidate;
            }
        }

        public bool Result
        {
            get
            {
                return m_Result;
            }
            set
            {
                m_Result = value;
                m_Changed = true;
            }
        }
    }

    [ComVisible(false)]
    public class GetTrainingIdArgs
    {
        /// <summary>
        /// SuperDoc and Result are fixed at construction and have getters only; TrainingId is the
        /// sole writable value.
        /// </summary>
        private dcore.SuperDoc m_Superdoc;
        private RID m_Result;
        private string m_TrainingId;
        internal bool m_Changed;

        public GetTrainingIdArgs(dcore.SuperDoc Superdoc, RID Result)
        {
            // The training ID starts empty, and m_Changed stays false until the setter runs.
            m_TrainingId = "";
            m_Result = Result;
            m_Superdoc = Superdoc;
            m_Changed = false;
        }

        public dcore.SuperDoc SuperDoc
        {
            get
            {
                return m_Superdoc;
            }
        }

        public RID Result
        {
            get
            {
                return m_Result;
            }
        }

        public string TrainingId
        {
            get
            {
                return m_TrainingId;
            }
            set
            {
                m_TrainingId = value;
                m_Changed = true;
            }
        }
    }

    /// <summary>
    /// Class provide VBs of Late Collection
    /// </summary>
    internal static class LateBind
    {
        /// <summary>
        /// Reads RegionParameter, then fetches its Precision member by reflection, so the parameter
        /// object needs no compile-time type, and returns the value boxed as object. A null
        /// RegionParameter makes GetType throw, as does InvokeMember when no matching member
        /// exists; both exceptions are rethrown unchanged.
        /// </summary>
        public static object GetRegionPrecision(IRegionTemplate RegionTemplate)
        {
            try
            {
                object RegionParing = RegionTemplate.RegionParameter;
                // These flags let the name bind to either a public instance method or a property,
                // ignoring case.
                object arguments = RegionParing.GetType().InvokeMember("Precision", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.IgnoreCase | System.Reflection.BindingFlags.GetProperty, null, RegionParing, null);

                return arguments;
            }
            catch (Exception ErrorInfo)
            {
                string x = ErrorInfo.StackTrace;
                throw;
            }
        }
    }

    [ComVisible(false)]
    //Definition Class Externe FunctionEx to have dynamic Latebinding to a VB - Class
    public class CExtLateFunc : IDClass
    {
        /// <summary>
        /// Null until ExtFunc is set. Every forwarding method calls GetType on it, so ExtFunc must
        /// be assigned first; only CandidateCheckFunc turns the resulting failure into false.
        /// </summary>
        object mExtFunc;

        internal CExtLateFunc()
        {
        }

        /// <summary>
        /// Wraps the value in a one-element argument array and calls the target's ValueFormatFunc
        /// by name. A null result becomes an empty string, and any other object is turned into text
        /// with ToString.
        /// </summary>
        public string ValueFormatFunc(string value)
        {
            try
            {
                string[] arguments = new string[1];
                arguments[0] = value;
                object Result = mExtFunc.GetType().InvokeMember("ValueFormatFunc", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.IgnoreCase | System.Reflection.BindingFlags.GetProperty, null, mExtFunc, arguments);
                if (Result == null)
                    return "";

                return Result.ToString();
            }
            catch (Exception ErrorInfo)
            {
                string x = ErrorInfo.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Same forwarding as ValueFormatFunc, but to PreFormatFunc; null maps to an empty string
        /// and exceptions propagate.
        /// </summary>
        public string PreFormatFunc(string value)
        {
            try
            {
                string[] arguments = new string[1];
                arguments[0] = value;
                object result = mExtFunc.GetType().InvokeMember("PreFormatFunc", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.IgnoreCase | System.Reflection.BindingFlags.GetProperty, null, mExtFunc, arguments);

                if (result == null)
                    return "";

                return result.ToString();
            }
            catch (Exception ErrorInfo)
            {
                string x = ErrorInfo.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Unlike the other calls, every failure here returns false. A missing method, a null
        /// ExtFunc, a null return (the unboxing cast throws) and a non-bool return
        /// (InvalidCastException) all end in the catch.
        /// </summary>
        public bool CandidateCheckFunc(string value)
        {
            try
            {
                string[] arguments = new string[1];
                arguments[0] = value;
                return (bool)mExtFunc.GetType().InvokeMember("CandidateCheckFunc", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.IgnoreCase | System.Reflection.BindingFlags.GetProperty, null, mExtFunc, arguments);
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Passes SuperDoc and Result as a two-element object array, in that order, so they bind
        /// positionally to the target's GetTrainingId parameters. A null result gives an empty
        /// string.
        /// </summary>
        public string GetTrainingId(object SuperDoc, object Result)
        {
            try
            {
                object[] arguments = new object[2];
                arguments[0] = SuperDoc;
                arguments[1] = Result;
                object value = mExtFunc.GetType().InvokeMember("GetTrainingId", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.InvokeMethod | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.IgnoreCase | System.Reflection.BindingFlags.GetProperty, null, mExtFunc, arguments);

                if (value == null)
                    return "";

                return value.ToString();
            }
            catch (Exception ErrorInfo)
            {
                string x = ErrorInfo.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Any object may be stored, and nothing here checks that it has the expected members, so a
        /// mismatch shows up only when a forwarding method runs.
        /// </summary>
        public object ExtFunc
        {
            set
            { 
                mExtFunc = value; 
            }

            get
            { 
                return mExtFunc; 
            }
        }
    }
}
