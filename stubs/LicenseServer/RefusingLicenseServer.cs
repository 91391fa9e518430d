// Stand-in for the licensing product's licence server (online registration, activation and
// extension), which cannot be had here. It is a plain HTTP listener on this machine's loopback
// address that answers every request with a refusal (403 and its reason), so nothing is ever
// registered, activated or extended through it. The licensing runtime reaches it only through the
// DEPLOYLX_LICENSE_SERVER setting, e.g. http://127.0.0.1:8731/.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace LicenseServer
{
	public sealed class RefusingLicenseServer : IDisposable
	{
		private readonly HttpListener listener = new HttpListener();

		/// <summary>
		/// Listens at http://127.0.0.1:port/; port 0 takes a free one.
		/// </summary>
		public RefusingLicenseServer(int port)
		{
			if (port == 0)
			{
				TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
				probe.Start();
				port = ((IPEndPoint)probe.LocalEndpoint).Port;
				probe.Stop();
			}
			Url = "http://127.0.0.1:" + port + "/";
			this.listener.Prefixes.Add(Url);
			this.listener.Start();
			new Thread(Serve) { IsBackground = true }.Start();
		}

		public string Url { get; }

		/// <summary>
		/// The form fields of the latest request, as they came.
		/// </summary>
		public string LastRequest { get; private set; }

		/// <summary>
		/// Answers each request, whatever it asks, with 403: the first line of the body says
		/// "Refused", the second why, naming the action (the path) and the licence of the request.
		/// </summary>
		private void Serve()
		{
			while (true)
			{
				HttpListenerContext call;
				try
				{
					call = this.listener.GetContext();
				}
				catch (Exception)
				{
					return;
				}
				string form;
				using (StreamReader reader = new StreamReader(call.Request.InputStream, Encoding.UTF8)) form = reader.ReadToEnd();
				LastRequest = form;
				string license = "(none)";
				foreach (string pair in form.Split('&'))
				{
					if (pair.StartsWith("licenseId=")) license = Uri.UnescapeDataString(pair.Substring(10).Replace('+', ' '));
				}
				byte[] body = Encoding.UTF8.GetBytes("Refused\n" + call.Request.Url.AbsolutePath.Trim('/').ToUpperInvariant() + " for licence " + license + " is refused: this licence server grants nothing.");
				call.Response.StatusCode = 403;
				call.Response.ContentType = "text/plain; charset=utf-8";
				call.Response.ContentLength64 = body.Length;
				call.Response.OutputStream.Write(body, 0, body.Length);
				call.Response.Close();
			}
		}

		public void Dispose()
		{
			this.listener.Close();
		}

		/// <summary>
		/// Runs the stand-in at the port given (8731 when none) until the process is stopped.
		/// </summary>
		private static void Main(string[] args)
		{
			using (RefusingLicenseServer server = new RefusingLicenseServer(args.Length > 0 ? int.Parse(args[0]) : 8731))
			{
				Console.WriteLine("Licence server stand-in at " + server.Url + ": it refuses every request. Ctrl+C stops it.");
				Thread.Sleep(Timeout.Infinite);
			}
		}
	}
}
