/*
 * Checks that VLScgDecodeLicenseExt throws RMSLicenseDecodeException with a numeric code, both
 * from the library on an initialised handle and from a managed check made beforehand.
 */
using System;
using System.IO;
using System.Text;
using SentinelRMSDecode;
using SentinelRMSDecode.RMSException;
using SentinelRMSDecode.Structs;
using Xunit;

public class RMSDKDecodeTests
{
    public RMSDKDecodeTests()
    {
        // GetLibVersion reads lsdcod32.dll from the working folder, as on a product installation.
        Environment.CurrentDirectory = Path.GetDirectoryName(typeof(RMSDKDecode).Assembly.Location);
    }

    [Fact]
    public void DecodeLicenseExt_refuses_a_licence_string()
    {
        var d = new RMSDKDecode();
        int handle = 0;
        // Zero means success and fills in the handle.
        Assert.Equal(0u, d.VLScgInitialize(ref handle));
        var code = new CodeT();
        d.VLScgReset(handle, ref code);
        var sb = new StringBuilder(1024);
        int len = sb.Capacity;
        // Expects code 20, a message ending in the failing call's name, an empty code structure
        // and the length reset to 0.
        var ex = Assert.Throws<RMSLicenseDecodeException>(() => d.VLScgDecodeLicenseExt(handle, "4 FEATURE 1.0 * 12 31 2099 XYZ", sb, ref len, ref code));
        Assert.Equal(20u, ex.getErrorCode());
        Assert.EndsWith(":VLScgDecodeLicenseExt", ex.getErrorMessage());
        Assert.True(string.IsNullOrEmpty(code.feature_name));
        Assert.Equal(0, len);
        d.VLScgCleanup(ref handle);
    }

    [Fact]
    public void DecodeLicenseExt_rejects_a_negative_length_before_the_library()
    {
        var code = new CodeT();
        int len = -1;
        // Handle 1 was never initialised, so getting code 500 shows the negative length is
        // rejected before any native call.
        var ex = Assert.Throws<RMSLicenseDecodeException>(() => new RMSDKDecode().VLScgDecodeLicenseExt(1, "x", new StringBuilder(8), ref len, ref code));
        Assert.Equal(500u, ex.getErrorCode());
    }
}
