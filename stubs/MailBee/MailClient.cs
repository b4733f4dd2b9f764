// Stand-in for the MailBee library (which can't be had here): the parts its IMAP and POP3
// components share, handing the protocol work on to MailKit.
using System;
using System.Text;
using System.Threading;
using MailKit;
using MailKit.Security;
using MailBee.Security;

namespace MailBee
{
	/// <summary>Keeps the protocol talk in memory, at most the last MaxSize characters (0: all).</summary>
	public class Logger : IProtocolLogger
	{
		private readonly StringBuilder memory = new StringBuilder();

		public bool Enabled { get; set; }
		public bool MemoryLog { get; set; }
		public int MaxSize { get; set; }
		public IAuthenticationSecretDetector AuthenticationSecretDetector { get; set; }

		public string GetMemoryLog()
		{
			lock (memory) return memory.ToString();
		}

		public void LogConnect(Uri uri) { Write("Connected to " + uri + "\r\n"); }
		public void LogClient(byte[] buffer, int offset, int count) { Write("C: " + Encoding.UTF8.GetString(buffer, offset, count)); }
		public void LogServer(byte[] buffer, int offset, int count) { Write("S: " + Encoding.UTF8.GetString(buffer, offset, count)); }
		public void Dispose() { }

		private void Write(string text)
		{
			if (!Enabled || !MemoryLog)
				return;
			lock (memory) {
				memory.Append(text);
				if (MaxSize > 0 && memory.Length > MaxSize)
					memory.Remove(0, memory.Length - MaxSize);
			}
		}
	}

	/// <summary>What Imap and Pop3 share: connect, log in, disconnect, abort, with errors as MailBeeException.</summary>
	public abstract class MailClient : IDisposable
	{
		private readonly CancellationTokenSource abort = new CancellationTokenSource();
		private readonly int defaultPort;

		internal MailClient(int defaultPort)
		{
			Global.CheckLicense();
			this.defaultPort = defaultPort;
		}

		public Logger Log { get; } = new Logger();
		public SslStartupMode SslMode { get; set; }
		public bool IsConnected => Service.IsConnected;

		internal abstract MailService Service { get; }
		internal CancellationToken Token => abort.Token;

		public void Connect(string host) { Connect(host, defaultPort); }

		public void Connect(string host, int port)
		{
			Call(() => Service.Connect(host, port, SslMode == SslStartupMode.OnConnect ? SecureSocketOptions.SslOnConnect : SecureSocketOptions.None, Token));
		}

		public void Login(string user, string password, AuthenticationMethods methods)
		{
			Call(() => {
				if (methods == AuthenticationMethods.Regular)
					Service.AuthenticationMechanisms.Clear();
				Service.Authenticate(user, password, Token);
			});
		}

		public void Login(string user, string password, AuthenticationMethods methods, AuthenticationOptions options, object saslMethod)
		{
			Login(user, password, methods);
		}

		public void Disconnect() { Call(() => Service.Disconnect(true, Token)); }

		/// <summary>Ends the blocking call in progress, and any later one, in MailBeeUserAbortException.</summary>
		public void Abort() { abort.Cancel(); }

		public void Dispose() { Service.Dispose(); }

		internal T Call<T>(Func<T> call)
		{
			try {
				return call();
			} catch (Exception e) when (!(e is MailBeeException)) {
				if (abort.IsCancellationRequested)
					throw new MailBeeUserAbortException(e);
				throw new MailBeeException(e.Message, e);
			}
		}

		internal void Call(Action call) { Call(() => { call(); return 0; }); }
	}
}
