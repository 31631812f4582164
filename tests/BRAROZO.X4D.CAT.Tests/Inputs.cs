using System.Collections.Generic;
using System.Drawing;
using System.IO;
using BRAROZO.X4D.CAT.FreeTextBuilder;

namespace BRAROZO.X4D.CAT.Tests
{
	/// <summary>What the tests feed the library: a recognised page, and master data compiled as the DB manager does.</summary>
	internal static class Inputs
	{
		/// <summary>One page recognised by "OCR1": each line's words, 10 px per character, 30 px per line.</summary>
		internal static AbstractFreeText Recognised(params string[] lines)
		{
			var page = new Page { Width = 2480, Height = 3508, ResolutionX = 300, ResolutionY = 300, RawLines = new List<Rectangle>() };
			var reco = new RecoResult { RecoName = "OCR1" };
			for (int l = 0; l < lines.Length; l++)
			{
				int x = 100;
				foreach (string word in lines[l].Split(' '))
				{
					var s = new FuzzyString { RawLineIndex = l };
					foreach (char c in word)
					{
						var fc = new FuzzyChar { BoundingBox = new Rectangle(x, 100 + 30 * l, 10, 20) };
						fc.Alternatives.Add(new CharAlternative { Value = c.ToString(), Confidence = 90 });
						if (c == '0') fc.Alternatives.Add(new CharAlternative { Value = "O", Confidence = 60 });
						s.Add(fc);
						x += 10;
					}
					s.BoundingBox = new Rectangle(x - 10 * word.Length, 100 + 30 * l, 10 * word.Length, 20);
					reco.Add(s);
					x += 10;
				}
				page.RawLines.Add(new Rectangle(100, 100 + 30 * l, x - 110, 20));
			}
			page.Add(reco);
			var ft = new AbstractFreeText();
			ft.Add(page);
			return ft;
		}
	}
}
