/*
 * Exposes an engine candidate-check argument to add-in handlers: Candidate is read-only, and
 * Result writes straight through to the engine object, so a handler's verdict reaches the engine
 * without any copy-back.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.VisualStudio.Tools.Applications.Runtime;

namespace Zendelor.AddIn.DContext
{
	[ComVisible(false)]
	[CLSCompliant(true)]
	public class CandidateCheckArgs : System.EventArgs
	{
		internal DContextEngine.CandidateCheckArgs m_InternalCOMObject;

		[System.CLSCompliant(false)]
		public CandidateCheckArgs(DContextEngine.CandidateCheckArgs value)
		{			
			this.m_InternalCOMObject = value;
		}
		#region automated embedded class properties

		public string Candidate
		{
			get { return m_InternalCOMObject.Candidate; }
		}
		
		public bool Result
		{
			get { return m_InternalCOMObject.Result; }
			set { m_InternalCOMObject.Result = value; }
		}
		#endregion

	}
}
