/*
 * Wraps one interop parameter definition, reading and writing its Name, Type, Description and
 * IsOptional through to the interop object with no checks or caching. Each get and set is a
 * separate interop call, so values read here reflect the object's current state.
 */
using System;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class CATParameterDefinition
    {
        internal Zendelor.DCID.Interop.ICATParameterDefinition m_InternalCOMObject;
        [CLSCompliant(false)]
        public CATParameterDefinition(Zendelor.DCID.Interop.ICATParameterDefinition value)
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

        public ECATParameterType Type
        {
            get
            {
                // Type converts by numeric value between the interop and add-in ECATParameterType
                // enums, so both enums must keep the same numbers for a round trip to hold.
                return (ECATParameterType)m_InternalCOMObject.Type;
            }
            set
            {
                m_InternalCOMObject.Type = (Zendelor.DCID.Interop.ECATParameterType)value;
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

        public bool IsOptional
        {
            get
            {
                return m_InternalCOMObject.IsOptional;
            }
            set
            {
                m_InternalCOMObject.IsOptional = (value);
            }
        }
    }

}
