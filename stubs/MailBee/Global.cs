// Stand-in for the MailBee library (which can't be had here): the licence check, the exceptions
// and the settings the demos use. It accepts no licence key.
using System;

namespace MailBee
{
	public static class Global
	{
		// Only a test's own code sets this (by reflection) to begin behind the licence check.
		private static bool licensed = false;

		public static string LicenseKey
		{
			set { CheckLicense(); }
		}

		internal static void CheckLicense()
		{
			if (!licensed)
				throw new MailBeeLicenseException("The license key is invalid or missing: this stand-in of MailBee accepts no key.");
		}
	}

	public class MailBeeException : Exception
	{
		public MailBeeException(string message, Exception inner = null) : base(message, inner) { }
	}

	public class MailBeeLicenseException : MailBeeException
	{
		public MailBeeLicenseException(string message) : base(message) { }
	}

	public class MailBeeUserAbortException : MailBeeException
	{
		public MailBeeUserAbortException(Exception inner) : base("The operation was aborted by the user.", inner) { }
	}

	// Regular allows the plain login command only; All lets the server's SASL methods go first.
	public enum AuthenticationMethods { Regular, All }

	public enum AuthenticationOptions { None, AuthForResumeSession }
}

namespace MailBee.Security
{
	public enum SslStartupMode { Manual, OnConnect }
}
