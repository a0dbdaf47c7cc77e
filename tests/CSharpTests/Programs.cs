using System;
using System.Diagnostics;
using System.IO;
using Xunit;

// Windows Forms controls and Console.Out are shared, so the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// Runs a program of the checkout under Mono, as its README start command does.
/// </summary>
static class Programs
{
	public static readonly string Root =
		Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));

	public static string Run(string exe, string arguments, string folder, out string error, out int exitCode)
	{
		ProcessStartInfo info = new ProcessStartInfo("mono",
			"\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exe) + "\" " + arguments);
		info.UseShellExecute = false;
		info.RedirectStandardOutput = true;
		info.RedirectStandardError = true;
		info.WorkingDirectory = folder;
		using (Process process = Process.Start(info))
		{
			string output = process.StandardOutput.ReadToEnd();
			error = process.StandardError.ReadToEnd();
			process.WaitForExit();
			exitCode = process.ExitCode;
			return output;
		}
	}

	public static string Run(string exe, string arguments, string folder)
	{
		string error;
		int exitCode;
		string output = Run(exe, arguments, folder, out error, out exitCode);
		Assert.True(exitCode == 0, error);
		return output;
	}
}
