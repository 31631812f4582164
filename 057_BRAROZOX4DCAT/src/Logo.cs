using System.Drawing;

namespace BRAROZO.X4D.CAT
{
	/// <summary>
	/// Logo mit Lage und Bilddaten.
	/// </summary>
	public class Logo
	{
		/// <summary>
		/// Position of the logo on the page; Blob holds its image bytes.
		/// </summary>
		public Rectangle BoundingBox { get; set; }
		public byte[] Blob { get; set; }
	}

	/// <summary>
	/// Erkennungseinstellung.
	/// </summary>
	public class RecoSetting
	{
		public string Id { get; set; }
		public string DisplayName { get; set; }
		public bool Barcode { get; set; }
	}
}
