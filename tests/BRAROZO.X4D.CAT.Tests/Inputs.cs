using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using BRAROZO.X4D.CAT.FreeTextBuilder;
using Zendelor.ComCat2.Interop;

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

		/// <summary>Compiles a small vendor CSV into &lt;share&gt;/Default/x4d_db with the ComCat2 compiler, as the DB manager does.</summary>
		internal static string MasterData(out string share)
		{
			share = Path.Combine(Path.GetTempPath(), "cat057_" + Path.GetRandomFileName());
			string src = Path.Combine(share, "src");
			Directory.CreateDirectory(src);
			File.WriteAllText(Path.Combine(src, "Vendors.csv"), "ID;NAME;CITY\n1;Müller GmbH;Berlin\n2;Meier AG;Hamburg\n3;Schmidt KG;Berlin\n", Encoding.UTF8);
			var glb = new GlbClass();
			Config cfg = glb.CreateConfig();
			cfg.CreateChildStr("SrcPath", src);
			string db = Path.Combine(share, "Default", "x4d_db");
			cfg.CreateChildStr("DbPath", db);
			Config tab = cfg.CreateChild("Tab");
			tab.CreateChildStr("Name", "Vendors");
			foreach (string c in new[] { "ID", "NAME", "CITY" }) tab.CreateChildStr("Col", c);
			glb.CreateDatabase().Compile(cfg);
			return db;
		}
	}
}
