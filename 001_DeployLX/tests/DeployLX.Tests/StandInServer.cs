using System;
using LicenseServer;

namespace DeployLX.Tests
{
	/// <summary>
	/// Starts the licence-server stand-in on a free loopback port and points the setting
	/// DEPLOYLX_LICENSE_SERVER at it, as a user of the library would; disposing stops it and puts
	/// the setting back.
	/// </summary>
	internal sealed class StandInServer : IDisposable
	{
		private const string Setting = "DEPLOYLX_LICENSE_SERVER";
		private readonly string before = Environment.GetEnvironmentVariable(Setting);
		private readonly RefusingLicenseServer server = new RefusingLicenseServer(0);

		public StandInServer()
		{
			Environment.SetEnvironmentVariable(Setting, this.server.Url);
		}

		public string Url { get { return this.server.Url; } }

		public string Received { get { return this.server.LastRequest; } }

		public void Dispose()
		{
			Environment.SetEnvironmentVariable(Setting, this.before);
			this.server.Dispose();
		}
	}
}
