using System.Collections.Generic;
using System.IO;
using Xunit;

/// <summary>lanbevik.exe's own start, before it listens.</summary>
public class StartTests
{
    static readonly string cert = Run.AppPath + "/rxconnect.crt";

    public StartTests()
    {
        File.Delete(cert);
    }

    [Fact]
    public void VersionIsPrintedOnceTheCertificateIsThere()
    {
        Directory.CreateDirectory(Run.AppPath);
        File.WriteAllText(cert, "certificate");
        var (exit, output) = Run.Program("mono", "lanbevik.exe -v");
        Assert.Equal(0, exit);
        Assert.Contains("Pririvia Windows Proxy Services version 17243", output);
    }

    [Fact]
    public void AMissingCertificateIsDownloaded()
    {
        string www = Run.TempFolder();
        Directory.CreateDirectory(Path.Combine(www, "RxConnect"));
        File.WriteAllText(Path.Combine(www, "RxConnect", "rxconnect.crt"), "served certificate");
        using (Run.UpdateServer(www))
            Assert.Equal(0, Run.Program("mono", "lanbevik.exe -v").exit);
        Assert.Equal("served certificate", File.ReadAllText(cert));
    }

    [Fact]
    public void AFailedDownloadIsLoggedAndExits1()
    {
        var (exit, output) = Run.Program("mono", "lanbevik.exe -v");
        Assert.Equal(1, exit);
        Assert.Contains("Error downloading SSL Cert", File.ReadAllText(Run.AppPath + "/lanbevik.log"));
    }
}
