// Stand-in for the MailBee library (which can't be had here): e-mail messages, parsed by MimeKit.
using System;
using System.Collections.Generic;
using MimeKit;

namespace MailBee.Mime
{
	public class EmailAddress
	{
		internal EmailAddress(InternetAddressList list) { AsString = list.ToString(); }

		public string AsString { get; }
	}

	public class MailMessage
	{
		private MimeMessage message = new MimeMessage();

		public MailMessage() { }
		internal MailMessage(MimeMessage message) { this.message = message; }

		public EmailAddress From => new EmailAddress(message.From);
		public EmailAddress To => new EmailAddress(message.To);
		public string Subject => message.Subject ?? string.Empty;
		public DateTime Date => message.Date.LocalDateTime;
		public string BodyPlainText => message.TextBody ?? string.Empty;
		internal MimeMessage Message => message;

		/// <summary>Loads the message from an .eml file.</summary>
		public void LoadMessage(string path)
		{
			try {
				message = MimeMessage.Load(path);
			} catch (Exception e) {
				throw new MailBeeException(e.Message, e);
			}
		}
	}

	public class MailMessageCollection : List<MailMessage> { }
}
