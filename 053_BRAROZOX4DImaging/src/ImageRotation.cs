/*
 * Holds the options passed to image rotation, with their defaults set in the constructor, and a
 * helper that converts radians to degrees.
 */
using System;
using System.Runtime.InteropServices;

namespace BRAROZO.X4D.Imaging
{
    public class ImageRotationParams
    {
        public ImageRotationParams()
        {
            // Defaults: no rotation in a box, no cropping to ink, automatic landscape mode on, and
            // a SigmaAngleDegree of 0.02.
            m_RotateInBox = false;
            m_CropToInk = false;
            m_AutoLandscapeMode = true;
            m_SigmaAngleDegree = 0.02;
        }
        public bool RotateInBox
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return m_RotateInBox;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                m_RotateInBox = value;
            }
        }
        public bool CropToInk
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return m_CropToInk;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                m_CropToInk = value;
            }
        }
        public bool AutoLandscapeMode
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return m_AutoLandscapeMode;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                m_AutoLandscapeMode = value;
            }
        }
        public double SigmaAngleDegree
        {
            get
            {
                return m_SigmaAngleDegree;
            }
            set
            {
                m_SigmaAngleDegree = value;
            }
        }

        private bool m_RotateInBox;
        private bool m_CropToInk;
        private bool m_AutoLandscapeMode;
        /// <summary>
        /// All four setters store whatever value they receive, with no range checks.
        /// </summary>
        private double m_SigmaAngleDegree;
    }

    internal static partial class ImageRotation
    {
        static public double RadiansToDegree(double radians)
        {
            // Multiplies by 180/π. For example, π/2 radians gives 90 and π gives 180.
            return 180d / System.Math.PI * radians;
        }
    }
}
