/*
 * Wraps one interop function definition: Name, Description and Type read and write through to the
 * interop object, and CATParameterDefinitions returns the definition's parameter definitions as a
 * new wrapper on each read, or null when the interop side gives null.
 */
using System;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class CATFunctionDefinition
    {
        internal Zendelor.DCID.Interop.ICATFunctionDefinition m_InternalCOMObject;
        [CLSCompliant(false)]
        public CATFunctionDefinition(Zendelor.DCID.Interop.ICATFunctionDefinition value)
        {
            m_InternalCOMObject = value;
        }


        public string Name
        {
            get
            {
                return m_InternalCOMObject.Name;

            }
            set
            {
                m_InternalCOMObject.Name = (value);
            }
        }

        public string Description
        {
            get
            {
                return m_InternalCOMObject.Description;

            }
            set
            {
                m_InternalCOMObject.Description = (value);
            }
        }

        public ECATFunctionType Type
        {
            get
            {
                // Type is cast by numeric value between the interop and add-in ECATFunctionType
                // enums in both directions, with no check that the number is a defined member.
                return (ECATFunctionType)m_InternalCOMObject.Type;
            }
            set
            {
                m_InternalCOMObject.Type = (Zendelor.DCID.Interop.ECATFunctionType)value;
            }
        }

        public Zendelor.AddIn.DCID.CATParameterDefinitions CATParameterDefinitions
        {
            get
            {
                if (m_InternalCOMObject.CATParameterDefinitions == null)
                    return null;
                else
                    return new CATParameterDefinitions(m_InternalCOMObject.CATParameterDefinitions);
            }
        }
    }

}
