using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;

/// <summary>Runs the built programs and the update server stand-in as their users run them.</summary>
static class Run
{
    public static readonly string AppPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "/NORLAVEX/RxConnect/1.0.0.0";

    public static string Repo
    {
        get
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(dir, "stubs"))) dir = Path.GetDirectoryName(dir);
            return dir;
        }
    }

    public static Process Start(string file, string arguments, IDictionary<string, string> env = null, bool capture = true)
    {
        var info = new ProcessStartInfo(file, arguments) { UseShellExecute = false, RedirectStandardOutput = capture };
        if (env != null)
            foreach (var pair in env) info.EnvironmentVariables[pair.Key] = pair.Value;
        return Process.Start(info);
    }

    /// <summary>Runs to its end and gives its exit code and what it printed.</summary>
    public static (int exit, string output) Program(string file, string arguments, IDictionary<string, string> env = null)
    {
        using (Process process = Start(file, arguments, env))
        {
            string output = process.StandardOutput.ReadToEnd();
            if (!process.WaitForExit(60000)) process.Kill();
            return (process.ExitCode, output);
        }
    }

    /// <summary>Serves folder over HTTPS on 127.0.0.1:443 until disposed (stubs/update-server).</summary>
    public static IDisposable UpdateServer(string folder)
    {
        Process server = Start("python3", "\"" + Path.Combine(Repo, "stubs", "update-server", "update_server.py") + "\" \"" + folder + "\"");
        server.StandardOutput.ReadLine();
        return new Stopper(server);
    }

    public static string TempFolder()
    {
        string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Directory.CreateDirectory(dir);
        return dir;
    }

    class Stopper : IDisposable
    {
        readonly Process process;
        public Stopper(Process process) { this.process = process; }
        public void Dispose()
        {
            process.Kill();
            process.WaitForExit();
            Thread.Sleep(200);
        }
    }
}
