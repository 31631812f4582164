/*
 * Four quality levels; XmlEnum pins each member's XML text to its current name, so renaming a
 * member leaves stored XML readable.
 */
using System;
using System.Xml.Serialization;

namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgDatabase
{
    [Serializable]
    public enum Quality
    {
        [XmlEnum(Name = "Accurate")]
        Accurate,

        [XmlEnum(Name = "Reasonable")]
        Reasonable,

        [XmlEnum(Name = "Generous")]
        Generous,

        [XmlEnum(Name = "Careless")]
        Careless
    }
}
