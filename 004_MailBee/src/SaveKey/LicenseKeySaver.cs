/*
 * Parses the command line, checks that the last argument looks like a license key, and stores it
 * through the command classes from SaveKeyLib, always under the global name. Main picks the
 * storage targets from an optional leading flag, validates the key, and then calls
 * SaveKeyToRegistry and, for -m, SaveKeyToMachineConfig, in that order. Each save method turns any
 * exception into console messages and a false result. Main returns 0 when usage help is shown or
 * every requested save succeeds, and 1 on any bad argument or failed save.
 */
using System;
using System.Collections;
using System.Text.RegularExpressions;
using System.Reflection;
using System.Resources;
using MailBee.SaveKeyLib;

namespace SaveKey
{
	/// <summary>
	/// Command-line utility that stores a license key.
	/// </summary>
	class LicenseKeySaver
	{
		/// <summary>
		/// Messages that end in \r\n print a blank line after themselves, because WriteLine adds
		/// its own line break before the usage text follows.
		/// </summary>
		private const string errorWrongParamNum = "Incorrect number of parameters.\r\n";
		private const string errorWrongFlag = "Incorrect option specified.\r\n";
		private const string errorWrongProdName = "Incorrect component name specified.\r\n";
		private const string errorWrongLicense = "Incorrect license key specified.\r\n";
		private const string errorMsgReg = "Failed to store the license key to the registry.";
		private const string successMsgReg = "License key was successfully saved to the registry.";
		private const string errorMsgConf = "Failed to store the license key to 'machine.config' file.";
		private const string successMsgConf = "License key was successfully saved to 'machine.config' file.";

		#region Data

		/// <summary>
		/// Expects "MN", three digits, a dash, 28 word characters, a dash and 4 word characters. \w
		/// in .NET also accepts underscores and Unicode letters.
		/// </summary>
		public const string LicenseKeyPattern = @"MN\d{3}-\w{28}-\w{4}";
		/// <summary>
		/// Of these full names, Main passes only GlobalFullName to the save methods.
		/// </summary>
		public const string SmtpFullName = "MailBee.SmtpMail.Smtp";
		public const string Pop3FullName = "MailBee.Pop3Mail.Pop3";
		public const string ImapFullName = "MailBee.ImapMail.Imap";
		public const string PowerupFullName = "MailBee.Security.Powerup";
		public const string AntiSpamFullName = "MailBee.AntiSpam.BayesFilter";
		public const string OutlookFullName = "MailBee.Outlook.MsgConvert";
		public const string PstReaderFullName = "MailBee.Outlook.PstReader";
		public const string HtmlToPdfFullName = "MailBee.Pdf.HtmlToPdf";
		public const string GlobalFullName = "MailBee.Global";

		#endregion
		#region Service

		private static void ShowUsageInfo()
		{

			System.Console.WriteLine("Usage: SaveKey [<options>] <License key>");
			System.Console.WriteLine(" Options:");
			System.Console.WriteLine(" -r  Save license key to the registry (default)");
			System.Console.WriteLine(" -m  Save license key to 'machine.config' file (not recommended)\r\n");
			System.Console.WriteLine("Examples:");
			System.Console.WriteLine(" SaveKey MN700-XXXXXXXXXXXXXXXXXXXXXXXXXXXX-XXXX\r\n");
			System.Console.WriteLine(" SaveKey -r MN700-XXXXXXXXXXXXXXXXXXXXXXXXXXXX-XXXX");

		}

		/// <summary>
		/// Validates string against license key syntax.
		/// </summary>
		/// <param name="licenseKey">License key to validate</param>
		/// <returns>true if license key is valid</returns>
		private static bool ValidateLicenseKeySyntax(string licenseKey)
		{

			// IsMatch is unanchored, so it succeeds if the pattern appears anywhere in the string.
			// The whole argument is then stored, not just the matched part.
			string strPattern = LicenseKeyPattern;
			Regex regex = new Regex(strPattern);
			if (regex.IsMatch(licenseKey)) 
				return true;

			return false;
		}

		/// <summary>
		/// Tries to write license key to the registry.
		/// </summary>
		/// <param name="licenseKey">License key to store</param>
		/// <returns>true if license key was successfully stored</returns>
		private static bool SaveKeyToRegistry(string licenseKey, string productName)
		{
			// Any exception thrown by Execute is caught below and reported, so callers only see a
			// true or false result.
			SaveLicenseKeyToRegistryCommand command = new SaveLicenseKeyToRegistryCommand(licenseKey, productName);

			try
			{
				command.Execute();
			}
			catch(Exception ex)
			{
				System.Console.WriteLine(errorMsgReg + "\r\n");
				// The description list may hold zero, one or more entries. Only the first two are
				// printed, each one only if it exists.
				ArrayList errorDesc = SaveLicenseKeyCommand.GetErrorDesc(ex);

				if(errorDesc.Count > 0)
					System.Console.WriteLine("Reason: " + errorDesc[0] + "\r\n");
				if(errorDesc.Count > 1)
					System.Console.WriteLine("Detailed Reason: " + errorDesc[1] + "\r\n");
				
				return false;
			}

			return true;

		}

		/// <summary>
		/// Tries to write license key to 'machine.config' file.
		/// </summary>
		/// <param name="licenseKey">License key to store</param>
		/// <returns>true if license key was successfully stored</returns>
		private static bool SaveKeyToMachineConfig(string licenseKey, string productName)
		{
			// This mirrors SaveKeyToRegistry, with the machine.config command and its own
			// messages.
			SaveLicenseKeyToMachineConfigCommand command = new SaveLicenseKeyToMachineConfigCommand(licenseKey, productName);

			try
			{
				command.Execute();
			}
			catch(Exception ex)
			{
				System.Console.WriteLine(errorMsgConf + "\r\n");
				ArrayList errorDesc = SaveLicenseKeyCommand.GetErrorDesc(ex);

				if(errorDesc.Count > 0)
					System.Console.WriteLine("Reason: " + errorDesc[0] + "\r\n");
				if(errorDesc.Count > 1)
					System.Console.WriteLine("Detailed Reason: " + errorDesc[1] + "\r\n");
				
				return false;
			}

			return true;

		}

		#endregion
		#region Program entry point

		[STAThread]
		static int Main(string[] args)
		{

			// The version shown is read from the running assembly's metadata at run time.
			System.Console.WriteLine("AllaVo MailBee.NET Objects Save License Key Utility " + 
				" Version " + Assembly.GetExecutingAssembly().GetName().Version.ToString());
			System.Console.WriteLine("");

			// write usage help
			if(args.Length == 0) 
			{ 
				// Running with no arguments is treated as a request for help, so it exits with 0
				// rather than 1.
				ShowUsageInfo(); 
				return 0; 
			}

			// After the empty case, this rejects only three or more arguments.
			if(args.Length < 1 || args.Length > 2) 
			{ 
				System.Console.WriteLine(errorWrongParamNum);
				ShowUsageInfo(); 
				return 1; 
			}

			// default storage
			bool forReg = true;
			// forReg is never cleared, so -m adds machine.config on top of the registry instead of
			// replacing it.
			bool forConfig = false;
			string productName = string.Empty;
			string licenseKey = string.Empty;

			// analyze parameters

			if(args[0].Trim().StartsWith("-"))
			{
				// This strips leading dashes and slashes, so "-r" and "--r" both become "r".
				string key = args[0].TrimStart(new char[]{'-', '/'});
				switch(key)
				{
					case "r":
					{
						break;
					}
					case "m":
					{
						forConfig = true;
						break;
					}
					default:
					{
						System.Console.WriteLine(errorWrongFlag);
						ShowUsageInfo();
						return 1;
					}
				}
			}

			// The key is always the last argument. With a single argument "-r", the flag is
			// accepted, then "-r" fails this check and the program returns 1.
			if(ValidateLicenseKeySyntax(args[args.Length - 1]))
				licenseKey = args[args.Length - 1];
			else
			{
				System.Console.WriteLine(errorWrongLicense);
				ShowUsageInfo();
				return 1;
			}

			// store key
			if(forReg)
			{
				// The registry save runs first. If it fails, the method returns at once and
				// machine.config is not attempted.
				if(!SaveKeyToRegistry(licenseKey, GlobalFullName))
					return 1;

				System.Console.WriteLine(successMsgReg);
			}

			if(forConfig)
			{
				if(!SaveKeyToMachineConfig(licenseKey, GlobalFullName))
					return 1;

				System.Console.WriteLine(successMsgConf);
			}

			// Reached only after every requested save has succeeded.
			return 0;

		}

		#endregion
	}
}
