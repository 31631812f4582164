/*
 * Checks two lookup paths of the host's master-data code. The first is CATDatabase.FullMatch in
 * completion mode over a small XML database written to a temp file. The second is a RowQuery
 * regular-expression filter over the DataSet read from the MasterData dump, whose share folder is
 * deleted afterwards.
 */
using System;
using System.IO;
using System.Linq;
using Xunit;
using Zendelor.CAT.Database;

namespace BRAROZO.X4D.CAT.Tests
{
	public class LookupModeTests
	{
		[Fact]
		public void CompletionWithoutAWildcardMatchesFromTheCellsStart()
		{
			// the host's CATDatabase, which WebVerify's DB lookup asks with the column's search mode (Completion: 4)
			string f = Path.GetTempFileName();
			// Rows are numbered in the order written, so Nordbank AG is row 0, Kaufhaus Nordstern
			// 1 and Schulze GmbH 2.
			File.WriteAllText(f, "<Database><Table Name=\"Vendors\">" + string.Concat(new[] { "Nordbank AG", "Kaufhaus Nordstern", "Schulze GmbH" }.Select(n => "<Row><Col Name=\"NAME\">" + n + "</Col></Row>")) + "</Table></Database>");
			var db = new Zendelor.DCat.Interop.DatabaseClass();
			try
			{
				Assert.Equal(0, db.Init(f));
				// FullMatch returns an object array of matching row indices, turned into ints here
				// so the asserts compare plain arrays.
				Func<string, int[]> Rows = v => ((object[])db.FullMatch("Vendors", new[] { "NAME" }, new[] { v }, new[] { 4 }, 300)).Select(Convert.ToInt32).ToArray();
				Assert.Equal(new[] { 0 }, Rows("nord"));   // Nordbank AG, not Kaufhaus Nordstern
				Assert.Empty(Rows("ulze"));
			}
			finally { File.Delete(f); }
		}

		[Fact]
		public void RegularExpressionWithAnUmlautIsReadAsTheKeys()
		{
			string share, dump = global::CAT.Tests.MasterData.Make(out share);
			try
			{
				using (var ds = new DataSet(dump))
				{
					Func<string, int[]> Rows = re => { var q = new RowQuery(ds.Tables["Vendors"]); q.AddFilterColumnByRegexp("NAME", re, EMatchQuality.Exact, ECharMode.UseStdClasses, false); return q.ResultList().Select(r => r.Id).ToArray(); };
					Assert.Equal(new[] { 0 }, Rows("Mü.*"));      // Müller GmbH
					Assert.Equal(new[] { 0 }, Rows(@"MÜ\D+"));   // \D stays "not a digit"
				}
			}
			finally { Directory.Delete(share, true); }
		}
	}
}
