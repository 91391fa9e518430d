using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using DeployLX.Licensing.v5;
using LicenseAttributes;
using Xunit;

// Mono's test host can crash when the other test classes run beside the wizard tests, which set
// process-wide state (environment settings, the screen); all tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DeployLX.Tests
{
	/// <summary>
	/// The wizard tests run one at a time: they share the screen and the persistent store, which
	/// each clears after (AppData).
	/// </summary>
	public abstract class WizardTest : IDisposable
	{
		public void Dispose()
		{
			AppData.Clear();
		}

		/// <summary>
		/// A licence with its own id, so the flags of one test are not another's.
		/// </summary>
		internal static string License(string limitsXml)
		{
			return "<License id=\"T-" + Guid.NewGuid().ToString("N") + "\">" + limitsXml + "</License>";
		}

		internal static T Limit<T>(string limitXml) where T : Limit
		{
			return (T)Licences.ReadLicense(License(limitXml)).GetLicenses()[0].GetLimits()[0];
		}

		internal static LicenseContext Session()
		{
			return new LicenseContext(typeof(LicensedWidget), null, LicenseUsageMode.Runtime, true);
		}

		/// <summary>
		/// Dates the first use of a period limit days back.
		/// </summary>
		internal static void Start(Limit period, int daysAgo)
		{
			period.SetPersistentData("FirstUse", DateTime.Now.AddDays(-daysAgo).Ticks, PersistentDataLocationType.SharedOrUser);
		}

		internal static T Find<T>(Control root, Func<T, bool> match) where T : Control
		{
			foreach (Control child in root.Controls)
			{
				T found = child as T;
				if (found != null && match(found)) return found;
				found = Find(child, match);
				if (found != null) return found;
			}
			return null;
		}

		internal static Button Button(Control root, string key)
		{
			return Find<Button>(root, button => button.Name == key);
		}

		/// <summary>
		/// Clicks the button named key after the step has returned, so the user's next step can
		/// answer the notice the click may open.
		/// </summary>
		internal static bool ClickLater(Control root, string key)
		{
			Button button = Button(root, key);
			button.BeginInvoke(new MethodInvoker(button.PerformClick));
			return true;
		}

		/// <summary>
		/// The text of the notice open over the wizard, which OK then closes; null while there is none.
		/// </summary>
		internal static string AnswerNotice()
		{
			foreach (Form open in Application.OpenForms)
			{
				if (!(open is MessageBoxEx) || !open.Visible) continue;
				string text = Find<Label>(open, label => true).Text;
				Find<Button>(open, button => button.DialogResult == DialogResult.OK).PerformClick();
				return text;
			}
			return null;
		}

		/// <summary>
		/// Calls a protected On... method of a control, as its window would.
		/// </summary>
		internal static void Raise(Control control, string method, EventArgs e)
		{
			typeof(Control).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { e.GetType() }, null).Invoke(control, new object[] { e });
		}
	}

	/// <summary>
	/// Gives the test process an application-data folder of its own (XDG_CONFIG_HOME, which Mono
	/// reads for it), set as the assembly loads, before the library's store is first used, and
	/// deleted when the tests' application domain unloads.
	/// </summary>
	internal static class AppData
	{
		internal static readonly string Folder = Path.Combine(Path.GetTempPath(), "dlx-appdata-" + Guid.NewGuid().ToString("N"));

		[ModuleInitializer]
		internal static void Own()
		{
			Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Folder);
			AppDomain.CurrentDomain.DomainUnload += (sender, e) => Clear();
		}

		internal static void Clear()
		{
			if (Directory.Exists(Folder)) Directory.Delete(Folder, true);
		}
	}

	/// <summary>
	/// Plays the user in the wizard the session opens: a timer of the thread that shows it runs the
	/// steps in turn while the wizard is up, each until it returns true. A step that throws, or a
	/// wizard still open after 20 s, closes it; Check then fails the test.
	/// </summary>
	internal sealed class User : IDisposable
	{
		private readonly Timer timer = new Timer { Interval = 150 };
		private readonly LicenseContext session;
		private readonly Queue<Func<SuperForm, bool>> steps;
		private readonly DateTime deadline = DateTime.Now.AddSeconds(20);
		private Exception failure;

		public User(LicenseContext session, params Func<SuperForm, bool>[] steps)
		{
			this.session = session;
			this.steps = new Queue<Func<SuperForm, bool>>(steps);
			this.timer.Tick += new EventHandler(OnTick);
			this.timer.Start();
		}

		private void OnTick(object sender, EventArgs e)
		{
			SuperForm form = this.session.form;
			if (form == null || !form.Visible || this.failure != null) return;
			try
			{
				if (DateTime.Now > this.deadline) throw new TimeoutException("The wizard stayed open.");
				if (this.steps.Count > 0 && this.steps.Peek()(form)) this.steps.Dequeue();
			}
			catch (Exception ex)
			{
				this.failure = ex;
				form.CurrentPage.AutoClose = true;
				form.Close();
			}
		}

		public void Check()
		{
			if (this.failure != null) throw new Exception("The user's step failed.", this.failure);
			Assert.Empty(this.steps);
		}

		public void Dispose()
		{
			this.timer.Dispose();
		}
	}
}

namespace System.Runtime.CompilerServices
{
	/// <summary>
	/// Marks a module initializer, as the compiler knows it; .NET Framework 4.8 does not have it.
	/// </summary>
	[AttributeUsage(AttributeTargets.Method)]
	internal sealed class ModuleInitializerAttribute : Attribute
	{
	}
}
