/*
 * Checks that DCat2 completion with a wildcard matches an umlaut pattern only from the start of
 * the NAME cell. The database is opened on the dump's folder and released before the share folder
 * is deleted.
 */
using System;
using System.IO;
using System.Linq;
using Xunit;

namespace BRAROZO.X4D.CAT.Tests
{
	public class WildcardTests
	{
		[Fact]
		public void WildcardWithAnUmlautCompletesFromTheStart()
		{
			string share, db = global::CAT.Tests.MasterData.Make(out share);
			var dcat = new Zendelor.DCat2.Database();
			try
			{
				Assert.Equal(0, dcat.Init(Path.GetDirectoryName(db)));
				Func<string, int[]> Rows = v => ((object[])dcat.FullMatch("Vendors", new object[] { "NAME" }, new object[] { v }, new object[] { 0x4 | 0x2 }, 0)).Select(Convert.ToInt32).ToArray();
				Assert.Equal(new[] { 1 }, Rows("Mü?l"));   // Müller GmbH: ü as u, the end open
				Assert.Empty(Rows("ü?l"));                 // the start stays bound
			}
			finally { dcat.ReleaseInstance(); Directory.Delete(share, true); }
		}
	}
}
