/*
 * Runs built console programs as separate Mono processes through Programs.Run and checks their
 * standard output; the three-argument Run already fails the test on a non-zero exit, so only the
 * failing-schema test uses the overload that returns the error text and exit code.
 */
using System;
using System.IO;
using System.Net;
using Xunit;

public class ConsoleProgramTests
{
	[Fact]
	public void SecondPersonTransformerPrintsTheSecondPersonAlone()
	{
		Assert.Equal("Alan Turing, born 1912\n",
			Programs.Run("SecondPersonTransformer.exe", "", Path.Combine(Programs.Root, "007_part/src")));
	}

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
	public void SchemaReflectionPrintsTypesThenElementsWithTheirGroups()
	{
		Assert.Equal("ZooType\nAnimalType\nAnimalType\n" +
			"element: zoo, substitution: \nelement: animal, substitution: \n" +
			"element: lion, substitution: animal\nelement: zebra, substitution: animal\n",
			Programs.Run("SchemaReflection.exe", "", Path.Combine(Programs.Root, "009_part/src")));
	}

	[Fact]
	public void SchemaReflectionFailsOnAZooThatBreaksTheSchema()
	{
		string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
		Directory.CreateDirectory(folder);
		File.Copy(Path.Combine(Programs.Root, "009_part/src/zoo.xsd"), Path.Combine(folder, "zoo.xsd"));
		// tiger is not among the elements zoo, animal, lion and zebra that the test above expects,
		// so validation has to fail.
		File.WriteAllText(Path.Combine(folder, "zoo.xml"), "<zoo xmlns=\"urn:zoo\"><tiger name=\"Tom\"/></zoo>");
		string error;
		int exitCode;
		Programs.Run("SchemaReflection.exe", "", folder, out error, out exitCode);
		Directory.Delete(folder, true);
		Assert.NotEqual(0, exitCode);
		Assert.Contains("XmlSchemaValidationException", error);
	}

	[Fact]
	public void ZonerRunsTheExecutableInANewDomain()
	{
		Assert.StartsWith("hostname = ",
			Programs.Run("zoner.exe", "/z:Trusted /u:http://site.example MainApp.exe", AppDomain.CurrentDomain.BaseDirectory));
	}

	/// <summary>
	/// Covers no arguments, an unknown switch and an unknown zone name.
	/// </summary>
	[Theory]
	[InlineData("")]
	[InlineData("/q:x MainApp.exe")]
	[InlineData("/z:Bogus MainApp.exe")]
	public void ZonerPrintsTheUsageForAMalformedCommandLine(string arguments)
	{
		string output = Programs.Run("zoner.exe", arguments, AppDomain.CurrentDomain.BaseDirectory);
		Assert.StartsWith("Usage: zoner", output);
		// The usage lists each zone name on its own tab-indented line.
		Assert.Contains("\tTrusted\n", output);
	}
}
