/*
 * Exercises the configuration framework's types through their members: a
 * ConfigurationOperationException is round-tripped through BinaryFormatter and through its list of
 * collected exceptions, and the framework ObjectHeader is built from the serialization layer's
 * ObjectHeader, mapping that layer's enum values onto its own.
 */
using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using Zendelor.Configuration.Framework;
using Ss = Zendelor.Configuration.Serialization;
using Xunit;

public class FrameworkTests
{
    [Fact]
    public void SaveFailureReportSurvivesSerialization()
    {
        // The IOException becomes InnerException, and its message is checked after the round trip
        // to show the cause travels with it.
        var exc = new ConfigurationOperationException("Project save operation failed", new IOException("disk"));
        exc.Operation = ConfigurationOperation.Store;
        exc.Recoverable = true;

        var bf = new BinaryFormatter();
        var ms = new MemoryStream();
        bf.Serialize(ms, exc);
        // Serialize leaves the stream at its end, so it must be rewound before Deserialize can
        // read the object.
        ms.Position = 0;
        var back = (ConfigurationOperationException)bf.Deserialize(ms);

        Assert.Equal(ConfigurationOperation.Save, back.Operation);
        Assert.True(back.Recoverable);
        Assert.False(back.Recovered);
        Assert.Equal("disk", back.InnerException.Message);
    }

    [Fact]
    public void CollectedExceptionsAreKeptInOrder()
    {
        var exc = new ConfigurationOperationException("x");
        // Exceptions stays null until the first exception is added.
        Assert.Null(exc.Exceptions);
        exc.AddException(new IOException("a"));
        exc.AddExceptions(new Exception[] { new InvalidOperationException("b") });
        // The messages in order a then b show that both adds keep call order.
        Assert.Equal(new[] { "a", "b" }, Array.ConvertAll(new System.Collections.Generic.List<Exception>(exc.Exceptions).ToArray(), e => e.Message));
    }

    [Fact]
    public void StoredHeaderMapsToTheManagersSettings()
    {
        // Each enum maps to the framework's own, Zipped to GZip and SeekableStream to serial,
        // while the two numbers are copied unchanged.
        var stored = new Ss.ObjectHeader { managerFormat = 1, customFlags = 4, compressionSettings = Ss.CompressionMode.Zipped, storageStrategy = Ss.PreferredStorageStrategy.SeekableStream };
        var h = new ObjectHeader(stored);
        Assert.Equal(CompressionSettings.GZip, h.compressionSettings);
        Assert.Equal(PreferredStorageStrategy.serial, h.storageStrategy);
        Assert.Equal(1, h.managerFormat);
        Assert.Equal(4, h.customFlags);

        // Values the header does not know fall back to compressed and unlimited.
        h = new ObjectHeader(new Ss.ObjectHeader { compressionSettings = (Ss.CompressionMode)7, storageStrategy = (Ss.PreferredStorageStrategy)9 });
        Assert.Equal(CompressionSettings.GZip, h.compressionSettings);
        Assert.Equal(PreferredStorageStrategy.Unlimited, h.storageStrategy);
    }
}
