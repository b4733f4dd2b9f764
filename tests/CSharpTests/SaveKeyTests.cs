/*
 * Runs the licence-key saving console tool in-process: its non-public Main and helpers are invoked
 * through reflection, with the console output captured and the exit code returned. Tests that
 * write to the machine's registry key or to machine.config run inside KeepingRegistry or
 * WithMachineConfig, which record that state first and restore it afterwards. WithMachineConfig
 * nests KeepingRegistry, because the machine.config option also writes the registry.
 */
using System;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using MailBee.SaveKeyLib;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class SaveKeyTests
{
	const string Key = "MN700-0123456789ABCDEF0123456789AB-CDEF";
	const string SecuredKey = "MN700-41630527C9EB8DAF41630527C9EB-8DAF";
	const string RegPath = @"Software\AllaVo\MailBee.NET Objects";
	const string ValueName = "MailBee.Global.LicenseKey";
	/// <summary>
	/// Any public command type leads to the tool's assembly; its internal types are then looked up
	/// in it by name.
	/// </summary>
	static readonly Assembly Tool = typeof(SaveLicenseKeyCommand).Assembly;
	/// <summary>
	/// machine.config is looked up in the config folder under the runtime directory.
	/// </summary>
	static readonly string ConfigDir = Path.Combine(RuntimeEnvironment.GetRuntimeDirectory(), "config");
	static readonly string ConfigFile = Path.Combine(ConfigDir, "machine.config");

	// Runs LicenseKeySaver.Main as the program starts it; returns the exit code and the output.
	static int Run(out string output, params string[] args)
	{
		// Console.Out is restored in finally, so the capture ends even when Main throws.
		TextWriter saved = Console.Out;
		StringWriter writer = new StringWriter();
		Console.SetOut(writer);
		try {
			MethodInfo main = Tool.GetType("SaveKey.LicenseKeySaver").GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic);
			// The args array is wrapped in an object[], so it is passed to Main as its single
			// parameter and not spread across parameters.
			return (int)main.Invoke(null, new object[] { args });
		} finally {
			Console.SetOut(saved);
			output = writer.ToString();
		}
	}

	static object CallPrivate(Type type, string name, params object[] args)
	{
		// A null target fits static methods. An exception from the method arrives wrapped in
		// TargetInvocationException.
		return type.GetMethod(name, BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, args);
	}

	// Runs the action with the registry value as it was before, and puts that state back afterwards.
	static void KeepingRegistry(Action action)
	{
		// Notes whether the parent branch existed, so cleanup knows whether to delete everything
		// the test created.
		bool hadBranch = Registry.LocalMachine.OpenSubKey(@"Software\AllaVo") != null;
		RegistryKey key = Registry.LocalMachine.OpenSubKey(RegPath);
		object before = key == null ? null : key.GetValue(ValueName);
		try {
			action();
		} finally {
			// If the branch was not there before, the whole tree is removed; otherwise only the
			// value is set back or deleted. The false argument means a missing key or value does
			// not throw.
			if (!hadBranch)
				Registry.LocalMachine.DeleteSubKeyTree(@"Software\AllaVo", false);
			else using (RegistryKey k = Registry.LocalMachine.CreateSubKey(RegPath)) {
				if (before == null) k.DeleteValue(ValueName, false); else k.SetValue(ValueName, before);
			}
		}
	}

	// Runs the action with machine.config holding the given text (null: no file), then restores it.
	static void WithMachineConfig(string text, Action action)
	{
		bool hadDir = Directory.Exists(ConfigDir);
		string before = File.Exists(ConfigFile) ? File.ReadAllText(ConfigFile) : null;
		try {
			if (text == null) {
				if (before != null) File.Delete(ConfigFile);
			} else {
				Directory.CreateDirectory(ConfigDir);
				File.WriteAllText(ConfigFile, text);
			}
			// A config write also touches the registry, so the registry is snapshotted inside the
			// file snapshot.
			KeepingRegistry(action);
		} finally {
			if (before != null) File.WriteAllText(ConfigFile, before);
			else if (File.Exists(ConfigFile)) File.Delete(ConfigFile);
			// Delete is not recursive, so the folder is removed only when this helper created it
			// and it is empty again.
			if (!hadDir && Directory.Exists(ConfigDir)) Directory.Delete(ConfigDir);
		}
	}

	[Fact]
	public void NoArgumentsShowsBannerAndUsage()
	{
		string output;
		Assert.Equal(0, Run(out output));
		Assert.StartsWith("AllaVo MailBee.NET Objects Save License Key Utility  Version ", output);
		Assert.Contains("Usage: SaveKey [<options>] <License key>", output);
	}

	[Fact]
	public void KeyIsStoredSecuredInRegistry()
	{
		KeepingRegistry(() => {
			// Both calls, with no option and with -r, store the secured form in the registry.
			foreach (string[] args in new[] { new[] { Key }, new[] { "-r", Key } }) {
				// Deleting the branch first makes the tool create the key itself.
				Registry.LocalMachine.DeleteSubKeyTree(@"Software\AllaVo", false);
				string output;
				Assert.Equal(0, Run(out output, args));
				Assert.Contains("License key was successfully saved to the registry.", output);
				Assert.Equal(SecuredKey, Registry.LocalMachine.OpenSubKey(RegPath).GetValue(ValueName));
			}
		});
	}

	[Fact]
	public void MachineConfigEntryReplacesEarlierOneAndLeavesNoBackup()
	{
		// The existing entry has a key of different case; it must be replaced, with other entries
		// kept and no .bak file left.
		WithMachineConfig("<configuration><appSettings><add key=\"mailbee.global.LICENSEKEY\" value=\"old\" /><add key=\"other\" value=\"x\" /></appSettings></configuration>", () => {
			string output;
			Assert.Equal(0, Run(out output, "-m", Key));
			Assert.Contains("License key was successfully saved to the registry.", output);
			Assert.Contains("License key was successfully saved to 'machine.config' file.", output);
			string config = File.ReadAllText(ConfigFile);
			Assert.DoesNotContain("old", config);
			Assert.Contains("key=\"other\"", config);
			Assert.Contains("<add key=\"MailBee.Global.LicenseKey\" value=\"" + Key + "\" />", config);
			Assert.False(File.Exists(ConfigFile + ".bak"));
		});
		// A config with no appSettings section gets one created to hold the entry.
		WithMachineConfig("<configuration />", () => {
			string output;
			Assert.Equal(0, Run(out output, "-m", Key));
			string config = File.ReadAllText(ConfigFile);
			Assert.Contains("<appSettings>", config);
			Assert.Contains("key=\"MailBee.Global.LicenseKey\"", config);
		});
	}

	[Fact]
	public void MissingMachineConfigFails()
	{
		WithMachineConfig(null, () => {
			string output;
			// Exit code 1 signals failure; the reason names the folder that was searched.
			Assert.Equal(1, Run(out output, "-m", Key));
			Assert.Contains("Failed to store the license key to 'machine.config' file.", output);
			Assert.Contains("Reason: Machine.config file is not found in: '" + ConfigDir + "'", output);
		});
	}

	/// <summary>
	/// With InlineData, the values after the error string are gathered into the params array args.
	/// </summary>
	[Theory]
	[InlineData("Incorrect option specified.", "-x", Key)]
	[InlineData("Incorrect license key specified.", "-r", "MN70-0123456789ABCDEF0123456789AB-CDEF")]
	[InlineData("Incorrect number of parameters.", "-r", Key, "extra")]
	public void WrongInputShowsErrorAndUsage(string error, params string[] args)
	{
		string output;
		Assert.Equal(1, Run(out output, args));
		Assert.Contains(error, output);
		Assert.Contains("Usage: SaveKey", output);
	}

	[Fact]
	public void FailedStorePrintsReason()
	{
		WithMachineConfig("<configuration><broken>", () => {
			string output;
			Assert.Equal(1, Run(out output, "-m", Key));
			// Unclosed XML makes the store fail; only the short reason is printed.
			Assert.Matches("Failed to store the license key to 'machine.config' file\\.\\s+Reason: ", output);
			Assert.DoesNotContain("Detailed Reason", output);
		});
	}

	/// <summary>
	/// The first two cases are valid: lowercase letters and underscores in the middle part are
	/// accepted, and the key may sit inside other text. A middle part one character short, or a
	/// prefix other than MN, is rejected.
	/// </summary>
	[Theory]
	[InlineData("MN123-abcdefghijklmnopqrstuvwxyz_0-1234", true)]
	[InlineData("prefix MN700-0123456789ABCDEF0123456789AB-CDEF suffix", true)]
	[InlineData("MN700-0123456789ABCDEF0123456789A-CDEF", false)]
	[InlineData("XX700-0123456789ABCDEF0123456789AB-CDEF", false)]
	public void KeyPatternMatchesAnywhereInArgument(string key, bool valid)
	{
		Assert.Equal(valid, (bool)CallPrivate(Tool.GetType("SaveKey.LicenseKeySaver"), "ValidateLicenseKeySyntax", key));
	}

	[Theory]
	[InlineData(Key, SecuredKey)]
	// A non-hex pair stops reading: the pairs before it are XORed, the rest become 40.
	[InlineData("MN700-0123G56789ABCDEF0123456789AB-CDEF", "MN700-4163404040404040404040404040-8DAF")]
	// Text around the key is dropped; a key of another form stays as it is.
	[InlineData("xMN700-0123456789ABCDEF0123456789AB-CDEF1", SecuredKey)]
	[InlineData("MN700-short-CDEF", "MN700-short-CDEF")]
	public void SecuredFormXorsSecondAndThirdParts(string key, string secured)
	{
		// SecureLicenseKey is a static non-public method of the registry command.
		Assert.Equal(secured, CallPrivate(typeof(SaveLicenseKeyToRegistryCommand), "SecureLicenseKey", key));
	}

	[Fact]
	public void ErrorDescriptionAddsInnerMessageOfWrappedErrorsOnly()
	{
		// GetErrorDesc adds the inner exception's message only for an ApplicationException, giving
		// outer and then inner. An InvalidOperationException yields only its own message, even
		// when it has an inner one.
		ArrayList wrapped = SaveLicenseKeyCommand.GetErrorDesc(new ApplicationException("outer", new IOException("inner")));
		Assert.Equal(new object[] { "outer", "inner" }, wrapped.ToArray());
		Assert.Equal(new object[] { "outer" }, SaveLicenseKeyCommand.GetErrorDesc(new ApplicationException("outer")).ToArray());
		Assert.Equal(new object[] { "plain" }, SaveLicenseKeyCommand.GetErrorDesc(new InvalidOperationException("plain", new IOException("inner"))).ToArray());
	}
}
