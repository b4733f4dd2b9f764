// Stand-in for the MailBee library (which can't be had here): the POP3 component, handing the
// protocol work on to MailKit's Pop3Client.
using System;
using MailKit;
using MailKit.Net.Pop3;
using MailBee.Mime;

namespace MailBee.Pop3Mail
{
	public delegate void Pop3MessageDownloadedEventHandler(object sender, Pop3MessageDownloadedEventArgs e);

	public class Pop3MessageDownloadedEventArgs : EventArgs { }

	public class Pop3 : MailClient
	{
		private readonly Pop3Client client;

		public Pop3() : base(110) { client = new Pop3Client(Log); }

		internal override MailService Service => client;

		public event Pop3MessageDownloadedEventHandler MessageDownloaded;

		public int InboxMessageCount => client.Count;

		/// <summary>Downloads count messages from message number first (1-based) on.</summary>
		public MailMessageCollection DownloadEntireMessages(int first, int count)
		{
			return Call(() => {
				MailMessageCollection messages = new MailMessageCollection();
				for (int i = first - 1; i < first - 1 + count; i++) {
					messages.Add(new MailMessage(client.GetMessage(i, Token)));
					MessageDownloaded?.Invoke(this, new Pop3MessageDownloadedEventArgs());
				}
				return messages;
			});
		}
	}
}
