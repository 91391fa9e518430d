using System;
using System.Collections;
using System.IO;
using System.Net;
using System.Text;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Calls the licence server. Where it is comes from the setting DEPLOYLX_LICENSE_SERVER (an
	/// environment variable, e.g. http://127.0.0.1:8731/), which replaces the address a licence
	/// names: that one only goes along in the request. The action is posted to the server's path
	/// of that name, as form fields with the licence, the limit and the values (the licence's own
	/// when none are given); the server answers with a status line, then its text.
	/// </summary>
	internal static class LicenseServerClient
	{
		internal const string Setting = "DEPLOYLX_LICENSE_SERVER";

		public static ServerResult Call(string action, string url, Limit limit, SecureLicense license, IDictionary values)
		{
			string server = Environment.GetEnvironmentVariable(Setting);
			if (string.IsNullOrEmpty(server)) return new ServerResult(0, null, new SecureLicenseException("E_NoLicenseServerSetting", new object[] { Setting }));
			StringBuilder form = new StringBuilder();
			AddField(form, "action", action);
			AddField(form, "server", url);
			if (license != null) AddField(form, "licenseId", license.LicenseKey);
			if (license != null) AddField(form, "productId", license.GetProductId());
			if (limit != null) AddField(form, "limit", limit.LimitName);
			if (values == null && license != null) values = license.GetValues();
			if (values != null)
			{
				foreach (DictionaryEntry entry in values) AddField(form, entry.Key.ToString(), Convert.ToString(entry.Value));
			}
			Uri address = new Uri(new Uri(server), action.ToLowerInvariant());
			LicenseContext.Info("Calling the licence server {0} for {1}", address, action);
			try
			{
				HttpWebRequest request = (HttpWebRequest)WebRequest.Create(address);
				request.Method = "POST";
				request.ContentType = "application/x-www-form-urlencoded";
				request.Timeout = 30000;
				byte[] body = Encoding.UTF8.GetBytes(form.ToString());
				using (Stream stream = request.GetRequestStream()) stream.Write(body, 0, body.Length);
				using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
				{
					LicenseContext.Info("The licence server answered {0}", (int)response.StatusCode);
					return new ServerResult((int)response.StatusCode, ReadAnswer(response), null);
				}
			}
			catch (WebException ex)
			{
				HttpWebResponse refusal = ex.Response as HttpWebResponse;
				if (refusal == null) return new ServerResult(0, null, new SecureLicenseException("E_CouldNotConnectToServer", ex, new object[] { address }));
				using (refusal)
				{
					string reason = ReadAnswer(refusal);
					LicenseContext.Info("The licence server refused with {0}: {1}", (int)refusal.StatusCode, reason);
					return new ServerResult((int)refusal.StatusCode, reason, new SecureLicenseException("E_ServerRefused", new object[] { reason }));
				}
			}
		}

		private static void AddField(StringBuilder form, string name, string value)
		{
			if (value == null) return;
			if (form.Length > 0) form.Append('&');
			form.Append(Uri.EscapeDataString(name)).Append('=').Append(Uri.EscapeDataString(value));
		}

		/// <summary>
		/// The text after the status line of the answer.
		/// </summary>
		private static string ReadAnswer(HttpWebResponse response)
		{
			using (StreamReader reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
			{
				reader.ReadLine();
				return reader.ReadToEnd().Trim();
			}
		}
	}
}
