/*
 * Without an engine licence, initialization must throw ApplicationException naming the missing
 * module and leave imagecollection unset.
 */
using System;
using XExportExtension;
using Xunit;

public class IDRSLicenseTests
{
    [Fact]
    public void InitIDRS_is_refused_without_an_engine_licence()
    {
        var e = Assert.Throws<ApplicationException>(() => IDRSLicense.InitIDRS());
        Assert.StartsWith("Cannot initialize iDRS: IDRS_ERROR_INVALID_LICENSE: no licence for module 0", e.Message);
        Assert.Null(IDRSLicense.imagecollection);
    }
}
