using System;
using System.IO;
using System.Net;
using Xunit;

public class ConsoleProgramTests
{
	[Fact]
	public void MainAppPrintsTheHostNameAndItsAddresses()
	{
		string[] lines = Programs.Run("MainApp.exe", "", Programs.Root).TrimEnd('\n').Split('\n');
		Assert.Equal("hostname = " + Dns.GetHostName(), lines[0]);
		Assert.True(lines.Length > 1);
		for (int i = 1 ; i < lines.Length ; i++)
			IPAddress.Parse(lines[i].Substring("Address: ".Length));
	}

	[Fact]
	public void ZonerRunsTheExecutableInANewDomain()
	{
		Assert.StartsWith("hostname = ",
			Programs.Run("zoner.exe", "/z:Trusted /u:http://site.example MainApp.exe", AppDomain.CurrentDomain.BaseDirectory));
	}

	[Theory]
	[InlineData("")]
	[InlineData("/q:x MainApp.exe")]
	[InlineData("/z:Bogus MainApp.exe")]
	public void ZonerPrintsTheUsageForAMalformedCommandLine(string arguments)
	{
		string output = Programs.Run("zoner.exe", arguments, AppDomain.CurrentDomain.BaseDirectory);
		Assert.StartsWith("Usage: zoner", output);
		Assert.Contains("\tTrusted\n", output);
	}
}
