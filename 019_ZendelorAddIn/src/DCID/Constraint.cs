using System;
using System.Runtime.InteropServices;

using Zendelor;

namespace Zendelor.AddIn.DCID
{
	/// <summary>
	// Defines a constraint of a DCID document
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class Constraint
	{
        /// <summary>
        /// Every member reads or writes through this COM object at call time, so the wrapper holds
        /// no state of its own and two wrappers over one object see the same values.
        /// </summary>
        internal Zendelor.DCID.Interop.IConstraint m_InternalCOMObject;

		/// <summary>
		/// Creates a new Constraint from the given Zendelor.DCID.Interop.Constraint.
		/// </summary>
        [CLSCompliant(false)]
        public Constraint(Zendelor.DCID.Interop.IConstraint value)
		{
			// A null argument is stored as is; every member then throws a NullReferenceException
			// on first use rather than here.
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// Returns or sets the name of the constraint object.
		/// </summary>
		public string Name
		{
			get { return m_InternalCOMObject.Name; }
			set { m_InternalCOMObject.Name = value; }
		}
		
		/// <summary>
		/// Returns or sets the tag of the constraint object.
		/// </summary>
		public string Tag
		{
			get { return m_InternalCOMObject.Tag; }
			set { m_InternalCOMObject.Tag = value; }
		}
		
		/// <summary>
		/// Returns the index of the constraint object. 
		/// </summary>
		public int Index
		{
			get { return m_InternalCOMObject.Index; }
		}
		
		/// <summary>
		/// Returns or sets the type of the constraint.
		/// </summary>
		public EConstraintType Type
		{
			get { return (Zendelor.AddIn.DCID.EConstraintType)m_InternalCOMObject.Type; }
			set { m_InternalCOMObject.Type = (Zendelor.DCID.Interop.EConstraintType)value; }
		}
		
		/// <summary>
		/// Returns or sets the CAT function.<br>
		/// The CAT function of a constraint has to be defined by the property CAT function of the class Constraint<br>
		/// if the type of the constraint is set to ecstCAT.<br>
		/// If one of these conditions fails, the Open process of the DCID designer method will fail.<br>
		/// </summary>
		public CATFunction CATFunction
		{
            // Each read builds a fresh wrapper, so two reads are never reference-equal even when
            // they wrap the same COM object.
            get { return (m_InternalCOMObject.CATFunction == null ? null : new CATFunction(m_InternalCOMObject.CATFunction)); }
            // Assigning null clears the underlying function instead of being rejected.
            set { m_InternalCOMObject.CATFunction = value == null ? null : value.m_InternalCOMObject; }
		}
		
		/// <summary>
		/// Returns or sets the script.<br>
		/// The script of a constraint has to be defined by the property Script of the class Constraint<br>
		/// if the type of the constraint is set to ecstScript.<br>
		/// If one of these conditions fails, the Open process of the DCID designer method will fail.<br>
		/// </summary>
		public Script Script
		{
            get { return (m_InternalCOMObject.Script == null ? null : new Script(m_InternalCOMObject.Script)); }
            set { m_InternalCOMObject.Script = (value == null ? null : value.m_InternalCOMObject); }
		}
		
		/// <summary>
		/// Returns or sets the script regions.
		/// </summary>
		public string[] ScriptRegions
		{
            // The COM side returns a variant, so it is converted to a string array on each read;
            // the returned array is a new copy and editing it does not change the constraint.
            get { return Converter.ConvertVariantToStringArray(m_InternalCOMObject.ScriptRegions); }
            set { m_InternalCOMObject.ScriptRegions = value; }
		}

        /// <summary>
        /// Returns or sets the name of the constraint that is used in the based data model.
        /// </summary>
        public string DisplayName
        {
            get { return m_InternalCOMObject.DisplayName; }
            set { m_InternalCOMObject.DisplayName = value; }
        }

        /// <summary>
        /// Sets the array containing information about the script region parameter types of the constraint.
        /// </summary>
        public bool[] ScriptRegionParameterTypes
        {
            // Like ScriptRegions, each read yields a fresh array; write back the whole array to
            // change a flag.
            get { return Converter.ConvertVariantToBoolArray(m_InternalCOMObject.ScriptRegionParameterTypes); }
            set { m_InternalCOMObject.ScriptRegionParameterTypes = value; }
        }

        /// <summary>
        /// Sets the array containing information about the script region valid types of the constraint.
        /// </summary>
        public bool[] ScriptRegionValidTypes
        {
            get { return Converter.ConvertVariantToBoolArray(m_InternalCOMObject.ScriptRegionValidTypes); }
            set { m_InternalCOMObject.ScriptRegionValidTypes = value; }
        }
	}
}
