/*
 * Wraps a word object from the interop layer, exposing its BoundingBox and AnalyzeROI as read-only
 * Rect wrappers.
 */
using System;
using System.Runtime.InteropServices;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [ComVisible(false), CLSCompliant(true)]
    public class Word
    {
        #region Members
        internal IWord m_InternalCOMObject;

        [CLSCompliant(false)]
        public Word(IWord value)
        {
            this.m_InternalCOMObject = value;
        }

        #endregion


        #region Properties
        public Rect BoundingBox
        {
            // Each read builds a new Rect, or returns null when the interop property is null.
            get { return (m_InternalCOMObject.BoundingBox == null ? null : new Rect(m_InternalCOMObject.BoundingBox)); }
        }

        public Rect AnalyzeROI
        {
            get { return (m_InternalCOMObject.AnalyzeROI == null ? null : new Rect(m_InternalCOMObject.AnalyzeROI)); }
        }
        #endregion
    }
}
