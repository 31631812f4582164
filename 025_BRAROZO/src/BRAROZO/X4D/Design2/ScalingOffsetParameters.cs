/*
 * Holds a DPI factor, a scaling factor and an integer offset for each of the x and y axes, plus an
 * IsSet flag that tells whether the values were supplied. The parameterless constructor gives the
 * neutral state (factors 1.0, offsets 0, IsSet false), and the six-argument constructor marks the
 * object as set. ReadValues and WriteValues move the seven values to and from a serializer Node
 * under fixed key names, so both methods must keep the same names. Copy produces a separate object
 * with the same values.
 */
using System;
using System.Diagnostics;

using BRAROZO.X4D.Serializer;

namespace BRAROZO.X4D.Design2
{
    public class ScalingOffsetParameters : ISerialisable
    {
        /// <summary>
        /// IsSet separates supplied values from defaults; it becomes true only through the
        /// six-argument constructor, an explicit set, or reading a true "IsSet" from a node.
        /// </summary>
        private bool _IsSet = false;
        /// <summary>
        /// These starting values are the same defaults ReadValues restores for a missing key, so a
        /// fresh object and one read from an empty node agree.
        /// </summary>
        private double _DpiFactor_x = 1.0;
        private double _DpiFactor_y = 1.0;
        private double _ScalingFactor_x = 1.0;
        private double _ScalingFactor_y = 1.0;
        private int _Offset_x = 0;
        private int _Offset_y = 0;

        #region Constructors 

        public ScalingOffsetParameters()
        {
            IsSet = false;
            DpiFactor_x = 1.0;
            DpiFactor_y = 1.0;
            ScalingFactor_x = 1.0;
            ScalingFactor_y = 1.0;
            Offset_x = 0;
            Offset_x = 0;
        }

        /// <summary>
        /// IsSet becomes true whatever values are passed, so even factors of 1.0 and offsets of 0
        /// count as set.
        /// </summary>
        public ScalingOffsetParameters(double dpiFactor_x, double dpiFactor_y, double scaleFactor_x, double scaleFactor_y, int offset_x, int offset_y)
        {
            IsSet = true;
            DpiFactor_x = dpiFactor_x;
            DpiFactor_y = dpiFactor_y;
            ScalingFactor_x = scaleFactor_x;
            ScalingFactor_y = scaleFactor_y;
            Offset_x = offset_x;
            Offset_y = offset_y;
        }
        #endregion

        public bool IsSet
        {
            set { _IsSet = value; }
            get { return _IsSet; }
        }

        public double DpiFactor_x
        {
            set { _DpiFactor_x = value; }
            get { return _DpiFactor_x; }
        }

        public double DpiFactor_y
        {
            set { _DpiFactor_y = value; }
            get { return _DpiFactor_y; }
        }

        public double ScalingFactor_x
        {
            set { _ScalingFactor_x = value; }
            get { return _ScalingFactor_x; }
        }

        public double ScalingFactor_y
        {
            set { _ScalingFactor_y = value; }
            get { return _ScalingFactor_y; }
        }

        public int Offset_x
        {
            set { _Offset_x = value; }
            get { return _Offset_x; }
        }

        public int Offset_y
        {
            set { _Offset_y = value; }
            get { return _Offset_y; }
        }

        #region BRAROZO.X4D.Design2.ScalingOffsetParameters Methods
        private void safeTrace(string source, string message)
        {
            Trace.WriteLine("----- BRAROZO.X4D.Design2::ScalingOffsetParameters: " + source + ": " + message + Environment.NewLine);
        }
        #endregion

        #region BRAROZO.X4D.Design2.ScalingOffsetParameters Interface


        /// <summary>
        /// Every member is a double, int or bool, so field-by-field assignment gives a copy that
        /// shares no state with this object; if an exception occurs, it is traced and null is
        /// returned.
        /// </summary>
        public ScalingOffsetParameters Copy()
        {
            ScalingOffsetParameters copied = new ScalingOffsetParameters();
            try
            {
                if (this == null)
                    return null;

                copied.IsSet = this.IsSet;
                copied.DpiFactor_x = this.DpiFactor_x;
                copied.DpiFactor_y = this.DpiFactor_y;
                copied.ScalingFactor_x = this.ScalingFactor_x;
                copied.ScalingFactor_y = this.ScalingFactor_y;
                copied.Offset_x = this.Offset_x;
                copied.Offset_y = this.Offset_y;
            }
            catch (Exception ex)
            {
                safeTrace("Copy()", "exception occurs\r\n" + ex.ToString());
                return null;
            }
            return copied;
        }

        /// <summary>
        /// Each key is read straight into its backing field, and a key the node reports as missing
        /// resets that field to its default. For example, a node holding only DpiFactor_x = 1.5
        /// yields 1.5 there and defaults everywhere else. An exception is traced and not rethrown,
        /// so fields read before it keep their new values and the keys after it are not reached.
        /// </summary>
        public void ReadValues(Node node)
        {
            try
            {
                if (!node.TryGetValue("IsSet", out _IsSet))
                    _IsSet = false;

                if (!node.TryGetValue("DpiFactor_x", out _DpiFactor_x))
                    _DpiFactor_x = 1.0;
                
                if (!node.TryGetValue("DpiFactor_y", out _DpiFactor_y))
                    _DpiFactor_y = 1.0;

                if (!node.TryGetValue("ScalingFactor_x", out _ScalingFactor_x))
                    _ScalingFactor_x = 1.0;

                if (!node.TryGetValue("ScalingFactor_y",out _ScalingFactor_y))
                    _ScalingFactor_y = 1.0;

                if (!node.TryGetValue("Offset_x", out _Offset_x))
                    _Offset_x = 0;

                if (!node.TryGetValue("Offset_y", out _Offset_y))
                    _Offset_y = 0;
            }
            catch (Exception ex)
            {
                safeTrace("ReadValues(Node)", "exception occurs\r\n" + ex.ToString());
            }
            return;
        }

        /// <summary>
        /// Writes the seven backing fields under the key names ReadValues looks up; an exception is
        /// traced and not rethrown, so the node may end up holding only some of the values.
        /// </summary>
        public void WriteValues(Node node)
        {
            try
            {
                node.AddValue("IsSet", _IsSet);
                node.AddValue("DpiFactor_x", _DpiFactor_x);
                node.AddValue("DpiFactor_y", _DpiFactor_y);
                node.AddValue("ScalingFactor_x", _ScalingFactor_x);
                node.AddValue("ScalingFactor_y", _ScalingFactor_y);
                node.AddValue("Offset_x", _Offset_x);
                node.AddValue("Offset_y", _Offset_y);
            }
            catch (Exception ex)
            {
                safeTrace("WriteValues(Node)", "exception occurs\r\n" + ex.ToString());
            }
            return;
        }
        #endregion
    }
}
