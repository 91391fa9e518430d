using System;
using System.Threading;
using LicenseAttributes;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A check that runs on a thread of its own, such as a registration or an extension that waits
	/// for a licence server, so the page that started it goes on. When it ends, completed is told on
	/// the thread that started it, through that thread's message loop when it has one, so the
	/// starter has its operation in hand by then. Stopping aborts the thread; the result is then
	/// Canceled.
	/// </summary>
	internal class ExtensionOperation
	{
		private readonly Thread thread;
		private volatile bool finished;
		private ValidationResult result = ValidationResult.Invalid;

		public ExtensionOperation(ValidationDelegate check, LicenseContext context, bool reportErrors, object[] args, EventHandler completed)
		{
			SynchronizationContext starter = SynchronizationContext.Current;
			this.thread = new Thread(delegate()
			{
				try
				{
					this.result = check(context, reportErrors, args);
				}
				catch (ThreadAbortException)
				{
					Thread.ResetAbort();
					this.result = ValidationResult.Canceled;
				}
				this.finished = true;
				if (completed == null) return;
				if (starter != null) starter.Post(delegate { completed(this, EventArgs.Empty); }, null);
				else completed(this, EventArgs.Empty);
			});
			this.thread.IsBackground = true;
			this.thread.Start();
		}

		/// <summary>
		/// The check has ended.
		/// </summary>
		public bool method_0() { return this.finished; }

		/// <summary>
		/// Stops the check while it runs.
		/// </summary>
		public void method_2()
		{
			if (!this.finished) this.thread.Abort();
		}

		/// <summary>
		/// The check's result; Invalid while it runs.
		/// </summary>
		public ValidationResult method_3() { return this.result; }
	}
}
