/*
 * Carries the data of an image-rotation notification: two angles, the image tag and a saved flag.
 * Each is a plain settable property with no checks.
 */
namespace Zendelor.AddIn.Verify {
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class OnImageRotatedEventArgs {
		
		/// <summary>
		/// Initializes a new instance of the <see cref="OnImageRotatedEventArgs"/> class.
		/// </summary>
		public OnImageRotatedEventArgs() {
		}
		
		private double _AbsoluteAngle;
		
		private double _ReleativeAngle;
		
		private Zendelor.AddIn.DCore.EImageTag _ImageType;
		
		private bool _ImageSaved;
		
		/// <summary>
		/// Unset fields read as their defaults: 0 for both angles, false for ImageSaved and numeric
		/// 0 for ImageType.
		/// </summary>
		public double AbsoluteAngle {
			get {
				return this._AbsoluteAngle;
			}
			set {
				this._AbsoluteAngle = value;
			}
		}
		
		public double ReleativeAngle {
			get {
				return this._ReleativeAngle;
			}
			set {
				this._ReleativeAngle = value;
			}
		}
		
		public Zendelor.AddIn.DCore.EImageTag ImageType {
			get {
				return this._ImageType;
			}
			set {
				this._ImageType = value;
			}
		}
		
		public bool ImageSaved {
			get {
				return this._ImageSaved;
			}
			set {
				this._ImageSaved = value;
			}
		}
	}
}
