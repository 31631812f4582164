/*
 * Exercises the DbBase wrapper and Util helpers: one test loads a database built by
 * MasterData.Make, checks its table list, version, row count and key lookups, then deletes the
 * temp share; the others check that a disposed handle throws and how cache sizes and elapsed
 * milliseconds are computed.
 */
using System;
using System.IO;
using Xunit;
using Zendelor.CAT.Wrap;

namespace CAT.Tests
{
    public class WrapTests
    {
        [Fact]
        public void DbBaseLoadsTheCompiledDumpAndTakesACacheSize()
        {
            string share, db = MasterData.Make(out share);
            try
            {
                using (var b = new DbBase())
                {
                    b.Load(db);
                    b.SetCacheSize("64MB");
                    b.CacheAllTables();
                    Assert.Equal(new[] { "Vendors" }, b.Tables());
                    Assert.Equal(1, b.DataVersion());
                    Assert.Equal(3, b.RowCount(0));
                    Assert.Equal("Berlin", b.KeyValue(0, 2, b.Key(0, 2, 2)));
                    Assert.Equal(2, b.KeyCount(0, 2));
                }
            }
            finally { Directory.Delete(share, true); }
        }

        [Fact]
        public void DisposedHandleRefusesUse()
        {
            var b = new DbBase();
            b.Dispose();
            Assert.Throws<ObjectDisposedException>(() => b.Tables());
        }

        [Fact]
        public void CacheSizeIsParsedAndCapped()
        {
            Assert.Equal(64L << 20, Util.MaxMem("64MB"));
            // A request above the limit is capped, so 4GB yields 1 GB.
            Assert.Equal(1L << 30, Util.MaxMem("4GB"));
            // A negative size falls back to 256 MB.
            Assert.Equal(256L << 20, Util.MaxMem(-1));
        }

        [Fact]
        public void MillisecSinceMeasuresFromAStartTime()
        {
            // A start two seconds back should read about 2000 ms; 1900 allows for timer
            // granularity, 60000 for slow test runs.
            Assert.InRange(Util.MillisecSince(DateTime.Now.AddSeconds(-2)), 1900, 60000);
        }
    }
}
