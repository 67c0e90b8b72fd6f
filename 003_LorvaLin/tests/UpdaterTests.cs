using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using Xunit;

/// <summary>
/// rxconnectupdater.exe run as its users run it, against the update server stand-in, with its dialogs
/// answered on the display through xdotool.
/// </summary>
public class UpdaterTests : IDisposable
{
    readonly string www = Run.TempFolder();
    readonly string programFiles = Run.TempFolder();
    readonly string programFolder;
    readonly string log = Run.AppPath + "/rxconnectupdater.log";
    readonly IDisposable server;

    public UpdaterTests()
    {
        programFolder = Path.Combine(programFiles, "Transaction Data", "Pririvia Connect");
        Directory.CreateDirectory(programFolder);
        File.Copy(Path.Combine(Run.Repo, "stubs", "7z.exe"), Path.Combine(programFolder, "7z.exe"));
        Directory.CreateDirectory(Path.Combine(www, "RxConnect", "beta"));
        // The shared folder, as lanbevik's start leaves it; the updater only writes into it.
        Directory.CreateDirectory(Run.AppPath);
        File.Delete(log);
        server = Run.UpdateServer(www);
    }

    public void Dispose()
    {
        server.Dispose();
    }

    void Offer(string folder, int build, bool withZip)
    {
        File.WriteAllText(Path.Combine(www, folder, "rxconnect.ver"), build + "\n");
        if (!withZip) return;
        // The built RxConnect, named as the updater starts it.
        using (ZipArchive zip = ZipFile.Open(Path.Combine(www, folder, "rxconnect" + build + ".zip"), ZipArchiveMode.Create))
        {
            zip.CreateEntryFromFile("RxConnect.exe", "rxconnect.exe");
            zip.CreateEntryFromFile("RxConnect.exe.config", "rxconnect.exe.config");
            foreach (string dll in Directory.GetFiles(".", "*.dll").Where(f => !Path.GetFileName(f).StartsWith("xunit")))
                zip.CreateEntryFromFile(dll, Path.GetFileName(dll));
        }
    }

    System.Diagnostics.Process Updater(string argument)
    {
        // Mono takes a started program's folder up to the last '/', so the run names the program folder.
        return Run.Start("mono", "rxconnectupdater.exe " + argument,
            new Dictionary<string, string> { ["ProgramFiles(x86)"] = programFiles, ["MONO_PATH"] = programFolder }, false);
    }

    static void Answer(string button)
    {
        string find = "timeout 30 xdotool search --sync --onlyvisible --name '^" + button + "$' | head -1";
        Assert.Equal(0, Run.Program("bash", "-c \"w=$(" + find + ") && sleep 0.5 && xdotool mousemove --window $w 5 5 click 1\"").exit);
    }

    static int ExitCode(System.Diagnostics.Process process)
    {
        Assert.True(process.WaitForExit(60000));
        return process.ExitCode;
    }

    [Fact]
    public void VersionIsPrinted()
    {
        var (exit, output) = Run.Program("mono", "rxconnectupdater.exe -v");
        Assert.Equal(0, exit);
        Assert.Contains("Pririvia Connect Updater version 16286", output);
    }

    [Fact]
    public void NoArgumentShowsTheUsageAndExits1()
    {
        var updater = Updater("");
        Answer("OK");
        Assert.Equal(1, ExitCode(updater));
    }

    [Fact]
    public void ANonNumericBuildShowsTheUsageAndExits1()
    {
        var (exit, output) = Run.Program("mono", "rxconnectupdater.exe abc");
        Assert.Equal(1, exit);
        Assert.Contains("Usage:", output);
    }

    [Fact]
    public void ANewerBuildIsDownloadedUnpackedAndStarted()
    {
        Offer("RxConnect", 17000, true);
        var updater = Updater("16000");
        Answer("Yes");
        Assert.Equal(0, ExitCode(updater));
        Assert.True(File.Exists(Path.Combine(programFolder, "rxconnect.exe")));
        Assert.True(File.Exists(Path.Combine(programFolder, "Newtonsoft.Json.dll")));
        Assert.Equal(0, Run.Program("timeout", "30 xdotool search --sync --onlyvisible --name ^RxConnect$").exit);
        // End the RxConnect that the updater started: the one run from this test's program folder.
        string rxConnect = Directory.GetDirectories("/proc").Select(Path.GetFileName).Where(p => p.All(char.IsDigit))
            .Single(p => { try { return File.ReadAllText("/proc/" + p + "/cmdline").Contains(programFiles); } catch (IOException) { return false; } });
        System.Diagnostics.Process.GetProcessById(int.Parse(rxConnect)).Kill();
    }

    [Fact]
    public void TheSameBuildIsUpToDate()
    {
        Offer("RxConnect", 17000, true);
        var updater = Updater("17000");
        Answer("OK");
        Assert.Equal(0, ExitCode(updater));
        Assert.False(File.Exists(Path.Combine(programFolder, "rxconnect.exe")));
    }

    [Fact]
    public void BetaAsksForItsBuildEvenWhenOlder()
    {
        Offer("RxConnect/beta", 100, false);
        var updater = Updater("beta");
        Answer("No");
        Assert.Equal(0, ExitCode(updater));
    }

    [Fact]
    public void NoVersionFileExits1()
    {
        var updater = Updater("16000");
        Answer("OK");
        Assert.Equal(1, ExitCode(updater));
    }

    [Fact]
    public void NoZipAfterTheDownloadInstallsNothing()
    {
        Offer("RxConnect", 17000, false);
        var updater = Updater("16000");
        Answer("Yes");
        Answer("OK");
        Assert.Equal(0, ExitCode(updater));
        Assert.Contains("Error Downloading file from remote server", File.ReadAllText(log));
        Assert.False(File.Exists(Path.Combine(programFolder, "rxconnect.exe")));
    }

    [Fact]
    public void AZipThatFailsToUnpackIsNotReportedComplete()
    {
        Offer("RxConnect", 17000, false);
        File.WriteAllText(Path.Combine(www, "RxConnect", "rxconnect17000.zip"), "not a zip");
        var updater = Updater("16000");
        Answer("Yes");
        Answer("OK");
        Assert.Equal(0, ExitCode(updater));
        Assert.DoesNotContain("Update Complete!", File.ReadAllText(log));
    }

    [Fact]
    public void No7zInstallsNothing()
    {
        File.Delete(Path.Combine(programFolder, "7z.exe"));
        Offer("RxConnect", 17000, true);
        var updater = Updater("16000");
        Answer("Yes");
        Answer("OK");
        Assert.Equal(0, ExitCode(updater));
        Assert.DoesNotContain("Error Downloading", File.ReadAllText(log));
        Assert.False(File.Exists(Path.Combine(programFolder, "rxconnect.exe")));
    }
}
