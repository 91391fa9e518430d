using System;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A licence server's answer to one call: its HTTP status (0 when no answer came), the text it
	/// sent, and for anything but an acceptance the exception that tells why.
	/// </summary>
	internal sealed class ServerResult
	{
		private readonly int status;
		private readonly string answer;
		private readonly Exception exception;

		internal ServerResult(int status, string answer, Exception exception)
		{
			this.status = status;
			this.answer = answer;
			this.exception = exception;
		}

		/// <summary>
		/// The server accepted the request (200).
		/// </summary>
		public bool Succeeded() { return this.status == 200; }

		/// <summary>
		/// The server changed what the licence rests on and asks for it to be validated again (205).
		/// </summary>
		public bool ShouldRetry() { return this.status == 205; }

		/// <summary>
		/// No server answered: none is set, or it could not be reached.
		/// </summary>
		public bool CouldNotConnect() { return this.status == 0; }

		public Exception GetException() { return this.exception; }

		/// <summary>
		/// The text of the answer after its status line.
		/// </summary>
		public string Answer { get { return this.answer; } }
	}
}
