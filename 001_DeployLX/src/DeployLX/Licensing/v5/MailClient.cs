using System;
using System.Text;
using LimitEvents;

namespace DeployLX.Licensing.v5
{
	internal static class MailClient
	{
		/// <summary>
		/// Opens a new e-mail to to in the user's mail program (a mailto: address, which
		/// ClipboardHelper.OpenUrl hands on), with the cc, bcc and in-reply-to addresses, subject and
		/// body that are given; false when there is no address or no program takes it.
		/// </summary>
		public static bool ComposeMail(string to, string cc, string subject, string body, string bcc, string inReplyTo)
		{
			if (string.IsNullOrEmpty(to)) return false;
			StringBuilder address = new StringBuilder("mailto:").Append(Uri.EscapeDataString(to));
			char separator = '?';
			string[] names = { "cc", "bcc", "in-reply-to", "subject", "body" };
			string[] values = { cc, bcc, inReplyTo, subject, body };
			for (int i = 0; i < names.Length; i++)
			{
				if (values[i] == null) continue;
				address.Append(separator).Append(names[i]).Append('=').Append(Uri.EscapeDataString(values[i]));
				separator = '&';
			}
			return ClipboardHelper.OpenUrl(address.ToString(), false);
		}
	}
}
