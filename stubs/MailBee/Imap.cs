// Stand-in for the MailBee library (which can't be had here): the IMAP component, handing the
// protocol work on to MailKit's ImapClient.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using MailKit;
using MailKit.Net.Imap;
using MailKit.Search;
using MailBee.Mime;

namespace MailBee.ImapMail
{
	public delegate void ImapEnvelopeDownloadedEventHandler(object sender, ImapEnvelopeDownloadedEventArgs e);
	public delegate void ImapEnvelopeDataChunkReceivedEventHandler(object sender, ImapEnvelopeDataChunkReceivedEventArgs e);

	public class ImapEnvelopeDownloadedEventArgs : EventArgs { }

	public class ImapEnvelopeDataChunkReceivedEventArgs : EventArgs
	{
		internal ImapEnvelopeDataChunkReceivedEventArgs(long total) { TotalBytesReceived = total; }

		public long TotalBytesReceived { get; }
	}

	[Flags]
	public enum EnvelopeParts { MailBeeEnvelope = 1, BodyStructure = 2 }

	public class Folder
	{
		internal Folder(string name) { Name = name; }

		/// <summary>The full name, as SelectFolder takes it.</summary>
		public string Name { get; }
	}

	public class FolderCollection : List<Folder> { }

	/// <summary>UIDs; ToString() gives them as an IMAP UID set.</summary>
	public class UidCollection : List<UniqueId>
	{
		public override string ToString() { return UniqueIdSet.ToString(this); }
	}

	public class ImapBodyStructure
	{
		private readonly BodyPart part;

		internal ImapBodyStructure(BodyPart part) { this.part = part; }

		public string ContentType => part.ContentType.MimeType;
		public string Disposition => (part as BodyPartBasic)?.ContentDisposition?.Disposition;
		public string Filename => (part as BodyPartBasic)?.FileName;

		/// <summary>This part and all parts below it.</summary>
		public ImapBodyStructure[] GetAllParts()
		{
			IEnumerable<ImapBodyStructure> below = (part as BodyPartMultipart)?.BodyParts.SelectMany(p => new ImapBodyStructure(p).GetAllParts());
			return new[] { this }.Concat(below ?? Enumerable.Empty<ImapBodyStructure>()).ToArray();
		}
	}

	public class Envelope
	{
		internal Envelope(IMessageSummary summary)
		{
			From = new EmailAddress(summary.Envelope.From);
			To = new EmailAddress(summary.Envelope.To);
			Subject = summary.Envelope.Subject ?? string.Empty;
			Date = (summary.Envelope.Date ?? summary.InternalDate ?? DateTimeOffset.MinValue).LocalDateTime;
			Size = (int)(summary.Size ?? 0);
			Uid = summary.UniqueId.Id;
			if (summary.Body != null)
				BodyStructure = new ImapBodyStructure(summary.Body);
		}

		public EmailAddress From { get; }
		public EmailAddress To { get; }
		public string Subject { get; }
		public DateTime Date { get; }
		public int Size { get; }
		public long Uid { get; }
		public ImapBodyStructure BodyStructure { get; }
	}

	public class EnvelopeCollection : List<Envelope> { }

	public class Imap : MailClient, ITransferProgress
	{
		private readonly ImapClient client;
		private IMailFolder folder;
		private Task connecting;

		public Imap() : base(143) { client = new ImapClient(Log); }

		internal override MailService Service => client;

		public event ImapEnvelopeDownloadedEventHandler EnvelopeDownloaded;
		public event ImapEnvelopeDataChunkReceivedEventHandler EnvelopeDataChunkReceived;

		/// <summary>The number of messages in the selected folder.</summary>
		public int MessageCount => folder.Count;

		/// <summary>Connects on a worker thread, then calls back with the state as AsyncState.</summary>
		public IAsyncResult BeginConnect(string server, int port, object proxy, object bindTo, AsyncCallback callback, object state)
		{
			connecting = Task.Factory.StartNew(s => Connect(server, port), state);
			if (callback != null)
				connecting.ContinueWith(t => callback(t), TaskScheduler.Default);
			return connecting;
		}

		/// <summary>Waits for BeginConnect, and throws its error if it failed.</summary>
		public void EndConnect()
		{
			try {
				connecting.Wait();
			} catch (AggregateException e) {
				throw e.InnerException;
			}
		}

		public FolderCollection DownloadFolders()
		{
			return Call(() => {
				FolderCollection folders = new FolderCollection();
				folders.AddRange(client.GetFolders(client.PersonalNamespaces[0], false, Token).Select(f => new Folder(f.FullName)));
				return folders;
			});
		}

		public void SelectFolder(string name)
		{
			Call(() => {
				folder = client.GetFolder(name, Token);
				folder.Open(FolderAccess.ReadWrite, Token);
			});
		}

		/// <summary>Searches the selected folder for ALL or NEW messages; this stand-in gives UIDs.</summary>
		public UidCollection Search(bool returnUids, string criteria, object charset)
		{
			return Call(() => {
				SearchQuery query;
				// This stub knows only the ALL and NEW criteria, in any letter case, and throws
				// MailBeeException for any other, unlike MailBee, which sends the criteria string
				// to the server as an IMAP SEARCH.
				switch (criteria.ToUpperInvariant()) {
					case "ALL": query = SearchQuery.All; break;
					case "NEW": query = SearchQuery.New; break;
					default: throw new MailBeeException("The search criteria are not supported: " + criteria);
				}
				UidCollection uids = new UidCollection();
				uids.AddRange(folder.Search(query, Token));
				return uids;
			});
		}

		/// <summary>Downloads the envelopes of a UID set (or of message numbers when isUid is false).</summary>
		public EnvelopeCollection DownloadEnvelopes(string messageSet, bool isUid, EnvelopeParts parts, int bodyPreviewSize)
		{
			return Call(() => {
				MessageSummaryItems items = MessageSummaryItems.UniqueId | MessageSummaryItems.Size | MessageSummaryItems.InternalDate | MessageSummaryItems.Envelope;
				if ((parts & EnvelopeParts.BodyStructure) != 0)
					items |= MessageSummaryItems.BodyStructure;
				IList<IMessageSummary> summaries = isUid
					? folder.Fetch(ParseSet(messageSet), items, Token)
					: folder.Fetch(ParseSet(messageSet).Select(n => (int)n.Id - 1).ToList(), items, Token);
				EnvelopeCollection envelopes = new EnvelopeCollection();
				foreach (IMessageSummary summary in summaries) {
					envelopes.Add(new Envelope(summary));
					EnvelopeDownloaded?.Invoke(this, new ImapEnvelopeDownloadedEventArgs());
				}
				return envelopes;
			});
		}

		/// <summary>Downloads whole messages by message numbers ("first:last"), or by UIDs.</summary>
		public MailMessageCollection DownloadEntireMessages(string messageSet, bool isUid)
		{
			return Call(() => {
				MailMessageCollection messages = new MailMessageCollection();
				foreach (UniqueId id in ParseSet(messageSet)) {
					messages.Add(new MailMessage(isUid ? folder.GetMessage(id, Token) : folder.GetMessage((int)id.Id - 1, Token)));
					EnvelopeDownloaded?.Invoke(this, new ImapEnvelopeDownloadedEventArgs());
				}
				return messages;
			});
		}

		/// <summary>Downloads one message, raising EnvelopeDataChunkReceived as its data comes in.</summary>
		public MailMessage DownloadEntireMessage(long id, bool isUid)
		{
			return Call(() => new MailMessage(isUid ? folder.GetMessage(new UniqueId((uint)id), Token, this) : folder.GetMessage((int)id - 1, Token, this)));
		}

		void ITransferProgress.Report(long bytesTransferred, long totalSize) { ((ITransferProgress)this).Report(bytesTransferred); }

		void ITransferProgress.Report(long bytesTransferred)
		{
			EnvelopeDataChunkReceived?.Invoke(this, new ImapEnvelopeDataChunkReceivedEventArgs(bytesTransferred));
		}

		private static UniqueIdSet ParseSet(string messageSet)
		{
			UniqueIdSet set;
			if (!UniqueIdSet.TryParse(messageSet, out set))
				throw new MailBeeException("Not a valid message set: " + messageSet);
			return set;
		}
	}
}
