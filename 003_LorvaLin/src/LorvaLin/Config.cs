/*
 * Holds the updater's settings: per-user paths under roaming application data, the update host and
 * version file name, version numbers, and the 7z location under the install folder. The instance
 * fields that build paths read the static appPath, which is set before any instance exists.
 */
using System;

namespace LorvaLin
{
    class Config
    {
		public static string appPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\NORLAVEX\\RxConnect\\1.0.0.0";

		public String webserver = "update-server.example";
		public int newVersion = 0;
		public int currentVersion;
		public String verfile = "rxconnect.ver";
		public String zipfile;
		public String zipexe = programFiles() + "\\7z.exe";
		public String rx30subdirectory = "rxconnect";
		public String icon = appPath + "\\icon.ico";
		public String logfile = appPath + "\\rxconnect.updater.log";


		public static string programFiles()
		{
			// Uses the x86 Program Files folder for a 64-bit process, or for a 32-bit process on
			// 64-bit Windows, where PROCESSOR_ARCHITEW6432 is set.
			if (8 == System.IntPtr.Size
				|| (!String.IsNullOrEmpty(System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432"))))
			{
				return Environment.GetEnvironmentVariable("ProgramFiles(x86)") + "\\Transaction Data\\Pririvia Connect";
			}
			else {
				return Environment.GetEnvironmentVariable("ProgramFiles") + "\\Transaction Data\\Pririvia Connect";
			}
		}
	}
}
