// Stand-in for the MailBee library (which can't be had here): a small Bayes spam filter. It counts
// the words of each trained message's subject and body per class (spam, not spam) and scores a
// message from 0 (not spam) to 100 (spam).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using MailBee.Mime;

namespace MailBee.AntiSpam
{
	public class BayesFilter
	{
		// One per class: how many messages were trained, and in how many of them each word stood.
		private class Counts
		{
			public int Messages;
			public Dictionary<string, int> Words = new Dictionary<string, int>();
		}

		private Counts spam = new Counts();
		private Counts notSpam = new Counts();

		public BayesFilter()
		{
			Global.CheckLicense();
		}

		public void TrainFilter(MailMessage msg, bool isSpam)
		{
			Counts counts = isSpam ? spam : notSpam;
			counts.Messages++;
			foreach (string word in Words(msg))
				counts.Words[word] = Count(counts, word) + 1;
		}

		/// <summary>0 to 100; 50 when no word of the message was trained.</summary>
		public int ScoreMessage(MailMessage msg)
		{
			double logOdds = 0;
			foreach (string word in Words(msg)) {
				double spamRate = Rate(spam, word), notSpamRate = Rate(notSpam, word);
				if (spamRate + notSpamRate == 0)
					continue;
				// The word's spam probability, drawn towards 0.5 while it was seen in few messages.
				int seen = Count(spam, word) + Count(notSpam, word);
				double p = (0.5 + seen * spamRate / (spamRate + notSpamRate)) / (1 + seen);
				logOdds += Math.Log(p / (1 - p));
			}
			return (int)Math.Round(100 / (1 + Math.Exp(-logOdds)));
		}

		public void SaveDatabase(string spamPath, string notSpamPath)
		{
			Save(spam, spamPath);
			Save(notSpam, notSpamPath);
		}

		/// <summary>Loads whichever of the two files exists; a class without a file starts empty.</summary>
		public void LoadDatabase(string spamPath, string notSpamPath)
		{
			spam = Load(spamPath);
			notSpam = Load(notSpamPath);
		}

		private static IEnumerable<string> Words(MailMessage msg)
		{
			string text = msg.Subject + " " + (msg.Message.TextBody ?? msg.Message.HtmlBody);
			return Regex.Matches(text.ToLowerInvariant(), @"[\p{L}\p{N}$']{3,30}").Cast<Match>().Select(m => m.Value).Distinct();
		}

		private static int Count(Counts counts, string word)
		{
			int n;
			counts.Words.TryGetValue(word, out n);
			return n;
		}

		private static double Rate(Counts counts, string word)
		{
			return counts.Messages == 0 ? 0 : (double)Count(counts, word) / counts.Messages;
		}

		// The file holds the message count on its first line, then a line "word<TAB>count" a word.
		private static void Save(Counts counts, string path)
		{
			try {
				File.WriteAllLines(path, new[] { counts.Messages.ToString() }.Concat(counts.Words.Select(w => w.Key + "\t" + w.Value)));
			} catch (Exception e) {
				throw new MailBeeException(e.Message, e);
			}
		}

		private static Counts Load(string path)
		{
			Counts counts = new Counts();
			if (!File.Exists(path))
				return counts;
			try {
				string[] lines = File.ReadAllLines(path);
				counts.Messages = int.Parse(lines[0]);
				foreach (string[] fields in lines.Skip(1).Select(l => l.Split('\t')))
					counts.Words[fields[0]] = int.Parse(fields[1]);
			} catch (Exception e) {
				throw new MailBeeException("The database file is damaged: " + path, e);
			}
			return counts;
		}
	}
}
