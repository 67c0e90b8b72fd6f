using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Windows.Forms;
using LanbeVik;
using RxConnect;
using Xunit;

/// <summary>
/// A peer (the pharmacy server stand-in) asks a listener on loopback for a scan; the stand-in scanner's
/// sources are folders, and each page is told apart by its width.
/// </summary>
public class ScanRequestTests
{
    const int Port = 6581;
    static readonly string configFile = Run.AppPath + "/scannerconfig.json";

    static ScanRequestTests()
    {
        // The shared folder, as lanbevik's start (Init.Main) leaves it before it listens.
        Directory.CreateDirectory(Run.AppPath);
        new SocketListener().Init(IPAddress.Loopback, Port, false);
    }

    readonly string sources = Run.TempFolder();

    public ScanRequestTests()
    {
        Environment.SetEnvironmentVariable("TWAIN_STUB_SOURCES", sources);
        File.Delete(configFile);
    }

    void Source(string name, params int[] pageWidths)
    {
        string dir = Path.Combine(sources, name);
        Directory.CreateDirectory(dir);
        for (int i = 0; i < pageWidths.Length; i++)
            using (var page = new Bitmap(pageWidths[i], 30))
                page.Save(Path.Combine(dir, "page" + i + ".png"), ImageFormat.Png);
    }

    (string output, Size[] images) Request(int version, bool duplex, bool batch)
    {
        string received = Run.TempFolder();
        var (exit, output) = Run.Program("mono", string.Join(" ", "pharmacyserver.exe 127.0.0.1", Port, version, duplex, batch, received));
        Assert.Equal(0, exit);
        var images = Directory.GetFiles(received).OrderBy(f => f).Select(f => { using (var i = Image.FromFile(f)) return i.Size; }).ToArray();
        return (output, images);
    }

    /// <summary>Waits up to 5 s for the scan's window to close, which ends its thread.</summary>
    static void AssertTheScanFormCloses()
    {
        for (int i = 0; i < 50 && Application.OpenForms.Count > 0; i++) Thread.Sleep(100);
        Assert.Equal(0, Application.OpenForms.Count);
    }

    [Fact]
    public void OneSheetIsSentAfterSackWithTheFinalHeader()
    {
        Source("Scanner", 50, 60, 70);
        var (output, images) = Request(11, false, false);
        Assert.StartsWith("sack", output);
        Assert.Equal(new[] { 50 }, images.Select(i => i.Width));
        Assert.Contains("completed=True aborttran=False emptyadf=False noscanners=False", output);
    }

    [Fact]
    public void BatchTakesEveryPageOfTheFeederInOrder()
    {
        Source("Scanner", 50, 60, 70);
        var (output, images) = Request(11, false, true);
        Assert.Equal(new[] { 50, 60, 70 }, images.Select(i => i.Width));
        Assert.Contains("completed=True", output);
    }

    [Fact]
    public void DuplexSendsBothSidesOfTheSheet()
    {
        Source("Scanner", 50, 60, 70);
        Assert.Equal(new[] { 50, 60 }, Request(11, true, false).images.Select(i => i.Width));
    }

    [Fact]
    public void AnEmptyFeederGivesEmptyadf()
    {
        Source("Scanner");
        var (output, images) = Request(11, false, true);
        Assert.Empty(images);
        Assert.Contains("completed=False aborttran=False emptyadf=True noscanners=False", output);
        AssertTheScanFormCloses();
    }

    [Fact]
    public void NoSourceGivesNoscanners()
    {
        var (output, images) = Request(11, false, false);
        Assert.Empty(images);
        Assert.Contains("completed=False aborttran=False emptyadf=False noscanners=True", output);
        AssertTheScanFormCloses();
    }

    [Fact]
    public void TheDefaultScannerIsUsedUnlessEveryScanPrompts()
    {
        Source("A", 50);
        Source("B", 90);
        var config = new ScannerConfig { useDefaultScanner = true, defaultScannerName = "B" };
        SessionListForm.writeScannerConfigFile(config);
        Assert.Equal(90, Request(11, false, false).images.Single().Width);
        config.promptEveryScan = true;
        SessionListForm.writeScannerConfigFile(config);
        Assert.Equal(50, Request(11, false, false).images.Single().Width);
    }

    [Fact]
    public void AWebcamTakesTheSavedRotationAndResolution()
    {
        Source("Webcam", 50);
        File.WriteAllLines(Path.Combine(sources, "Webcam", "resolutions.txt"), new[] { "320x240", "64x48" });
        SessionListForm.writeScannerConfigFile(new ScannerConfig { camResolution = "64 X 48", camRotation = 1 });
        var (output, images) = Request(10, false, false);
        Assert.DoesNotContain("sack", output);
        Assert.Equal(new Size(48, 64), images.Single());
    }

    [Fact]
    public void AWebcamsRotationIsSavedToRxConnectsConfiguration()
    {
        Source("Webcam", 50);
        File.WriteAllLines(Path.Combine(sources, "Webcam", "resolutions.txt"), new[] { "320x240" });
        Request(11, false, false);
        Assert.Equal(0, SessionListForm.readScannerConfigFile().camRotation);
        Assert.True(File.Exists(configFile));
    }
}
