using System;
using System.Runtime.InteropServices;

namespace Zendelor.XClassify.DocClassifier
{
	/// <summary>
	/// One classification hit as handed to COM callers (IDocClassifier Ex methods).
	/// </summary>
	[ComVisible(true), ClassInterface(ClassInterfaceType.None)]
	public class MatchItem : IMatchItem
	{
		private readonly string _engineName;
		private readonly string _className;
		private readonly double _confidence;

		public MatchItem(string engineName, string className, double confidence)
		{
			_engineName = engineName;
			_className = className;
			_confidence = confidence;
		}

		public string EngineName { get { return _engineName; } }
		public string ClassName { get { return _className; } }
		public double Confidence { get { return _confidence; } }
	}

	/// <summary>
	/// One classification hit as handed to script callers (Interface.IClassifier Ex methods).
	/// </summary>
	[ComVisible(false)]
	public class MatchItemVSTA : MatchItem, Zendelor.XClassify.Interface.IMatchItem
	{
		public MatchItemVSTA(string engineName, string className, double confidence) : base(engineName, className, confidence) { }
	}

	/// <summary>
	/// Decodes the licence values that the host hands over; the cipher is 007's Utils.RC4.
	/// </summary>
	internal static class TIFF
	{
		internal static string GetPageGeom(string key, byte[] data, bool isKeyHex)
		{
			return BRAROZO.X4D.WebVerify.Core.Common.Utils.RC4.Decrypt(key, data, isKeyHex);
		}
	}
}
