/*
 * Runs an online extension or renewal for a set of limits and switches the panel between progress,
 * success and error views as results arrive. RefreshTasks starts one ExtensionTask per limit that
 * needs one. Each task's completion reaches OnTaskCompleted, which waits until no started
 * operation reports method_0 false, then requests a transition or shows the success or error view.
 * The buttons built in InitializePanel drive the same transitions or restart failed tasks, and
 * DestroyHandle calls method_2 on any operation whose method_0 is still false.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Localization;
using LimitEvents;
using LicenseAttributes;
using App.Collections;

namespace DeployLX.Licensing.v5
{
	internal class ExtendOnlinePanel : Control3
	{
		/// <summary>
		/// Indexed in step with limits; an entry stays null for a limit whose imethod_2 collection
		/// is empty.
		/// </summary>
		private ExtendOnlinePanel.ExtensionTask[] tasks;

		private DeployLX.Licensing.v5.Limit[] limits;

		/// <summary>
		/// Created only when setting the Marquee style throws, so a null timer means the bar
		/// animates by itself.
		/// </summary>
		private Timer progressTimer;

		private System.Windows.Forms.Button stopButton;

		private System.Windows.Forms.Button backButton;

		private System.Windows.Forms.Button retryButton;

		private ProgressBar _progressing;

		private bool isRenewal;

		private DeployLX.Licensing.v5.ShadowLabel _extendingNotice;

		private Panel _errorPanel;

		private DeployLX.Licensing.v5.ShadowLabel _errorNotice;

		private System.Windows.Forms.Button _details;

		private PictureBox _errorImage;

		private DeployLX.Licensing.v5.ShadowLabel _successLabel;

		public ExtendOnlinePanel(DeployLX.Licensing.v5.Limit[] limits) : base(null)
		{
			this.InitializeComponent();
			// If Marquee cannot be set, a one-second timer drives ProgressTimer_Tick, which steps
			// the bar by hand through its 0 to 10 range.
			try
			{
				this._progressing.Style = ProgressBarStyle.Marquee;
			}
			catch
			{
				this.progressTimer = new Timer();
				this.progressTimer.Interval = 1000;
				this.progressTimer.Tick += new EventHandler(this.ProgressTimer_Tick);
			}
			this._errorImage.Image = IconLibrary.GetErrorIcon();
			this.limits = limits;
			// Starts true and is cleared at the first limit whose imethod_12 returns false; an
			// empty limits array leaves it true.
			this.isRenewal = true;
			foreach (IExtendableLimit limit in limits)
			{
				if (!limit.imethod_12())
				{
					this.isRenewal = false;
					break;
				}
			}
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

		private sealed class ExtensionTask
		{
			public ExtensionOperation Operation;

			public ValidationResult result;

			private EventHandler completedHandler;

			public ExtensionTask(IExtendableLimit limit, LicenseContext context, EventHandler onCompleted)
			{
				// Keeps const_0 until the operation reports, and const_0 counts as a failure when
				// OnTaskCompleted decides the outcome.
				this.result = ValidationResult.const_0;
				this.completedHandler = onCompleted;
				this.Operation = limit.imethod_15(context, true, new EventHandler(this.OnOperationCompleted));
			}

			/// <summary>
			/// Stores the operation's result before forwarding, so the panel handler reads this
			/// task's final result.
			/// </summary>
			public void OnOperationCompleted(object sender, EventArgs e)
			{
				this.result = this.Operation.method_3();
				if (this.completedHandler != null)
				{
					this.completedHandler(sender, e);
				}
			}
		}

		private void InitializeComponent()
		{
			this._progressing = new ProgressBar();
			this._extendingNotice = new DeployLX.Licensing.v5.ShadowLabel();
			this._errorPanel = new Panel();
			this._errorImage = new PictureBox();
			this._details = new DeployLX.Licensing.v5.SkinnedButton();
			this._errorNotice = new DeployLX.Licensing.v5.ShadowLabel();
			this._successLabel = new DeployLX.Licensing.v5.ShadowLabel();
			this._errorPanel.SuspendLayout();
			base.SuspendLayout();
			this._progressing.Location = new System.Drawing.Point(146, 160);
			this._progressing.Maximum = 10;
			this._progressing.Name = "_progressing";
			this._progressing.Size = new System.Drawing.Size(392, 23);
			this._progressing.TabIndex = 0;
			this._extendingNotice.AutoSize = true;
			this._extendingNotice.Location = new System.Drawing.Point(143, 131);
			this._extendingNotice.Name = "_extendingNotice";
			this._extendingNotice.Size = new System.Drawing.Size(4, 17);
			this._extendingNotice.TabIndex = 1;
			this._extendingNotice.SetThemeFont(DeployLX.Licensing.v5.ThemeFont.Medium);
			this._extendingNotice.BackColor = System.Drawing.Color.Transparent;
			this._errorPanel.BackColor = System.Drawing.Color.Transparent;
			this._errorPanel.Controls.Add(this._errorImage);
			this._errorPanel.Controls.Add(this._details);
			this._errorPanel.Controls.Add(this._errorNotice);
			this._errorPanel.Location = new System.Drawing.Point(146, 212);
			this._errorPanel.Name = "_errorPanel";
			this._errorPanel.Size = new System.Drawing.Size(395, 116);
			this._errorPanel.TabIndex = 3;
			this._errorPanel.Visible = false;
			this._errorImage.Location = new System.Drawing.Point(0, 0);
			this._errorImage.Name = "_errorImage";
			this._errorImage.Size = new System.Drawing.Size(48, 48);
			this._errorImage.TabIndex = 6;
			this._errorImage.TabStop = false;
			this._details.Location = new System.Drawing.Point(297, 88);
			this._details.Name = "_details";
			this._details.Size = new System.Drawing.Size(95, 26);
			this._details.TabIndex = 5;
			this._details.Text = "#UI_Details";
			this._details.Click += new EventHandler(this._details_Click);
			this._errorNotice.Location = new System.Drawing.Point(54, 0);
			this._errorNotice.Name = "_errorNotice";
			this._errorNotice.Size = new System.Drawing.Size(341, 72);
			this._errorNotice.TabIndex = 2;
			this._errorNotice.SetThemeFont(DeployLX.Licensing.v5.ThemeFont.Medium);
			this._successLabel.AutoSize = true;
			this._successLabel.Location = new System.Drawing.Point(144, 131);
			this._successLabel.Name = "_successLabel";
			this._successLabel.Size = new System.Drawing.Size(122, 17);
			this._successLabel.TabIndex = 4;
			this._successLabel.Text = "#UI_ExtensionSuccess";
			this._successLabel.SetThemeFont(DeployLX.Licensing.v5.ThemeFont.Medium);
			this._successLabel.Visible = false;
			this._successLabel.BackColor = System.Drawing.Color.Transparent;
			this._successLabel.Scale(DpiScale.Factor);
			base.Controls.Add(this._successLabel);
			base.Controls.Add(this._errorPanel);
			base.Controls.Add(this._extendingNotice);
			base.Controls.Add(this._progressing);
			base.Name = "ExtendOnlinePanel";
			this._errorPanel.ResumeLayout(false);
			base.ResumeLayout(false);
			base.PerformLayout();
		}

		/// <summary>
		/// Runs after the base handle is destroyed; it calls method_2 on every task operation that
		/// still reports method_0 false.
		/// </summary>
		protected override void DestroyHandle()
		{
			base.DestroyHandle();
			if (this.tasks != null)
			{
				foreach (ExtendOnlinePanel.ExtensionTask task in this.tasks)
				{
					if (task.Operation != null && !task.Operation.method_0())
					{
						task.Operation.method_2();
					}
				}
			}
		}

		public void RefreshTasks()
		{
			this._extendingNotice.Text = Localizer.smethod_0(this.isRenewal ? "UI_RenewingOnlineNotice" : "UI_ExtendingOnlineNotice", new object[0]);
			if (this.tasks == null)
			{
				// Allocated only once, so on later calls earlier tasks keep their slots and the
				// checks below can reuse them.
				this.tasks = new ExtendOnlinePanel.ExtensionTask[this.limits.Length];
			}
			for (int i = 0; i < this.limits.Length; i++)
			{
				// A limit is started only if its imethod_2 collection is non-empty and it has no
				// operation, or its operation finished with a result other than const_2 or
				// Valid. Running and successful tasks are kept on retry.
				if ((this.limits[i] as IExtendableLimit).imethod_2().Count != 0 && (this.tasks[i] == null || this.tasks[i].Operation == null || (this.tasks[i].Operation.method_0() && this.tasks[i].result != ValidationResult.Valid && this.tasks[i].result != ValidationResult.const_2)))
				{
					// Reads the session from HostForm, so this needs the panel to be hosted.
					this.tasks[i] = new ExtendOnlinePanel.ExtensionTask((IExtendableLimit)this.limits[i], this.HostForm.LicenseSession, new EventHandler(this.OnTaskCompleted));
				}
			}
		}

		/// <summary>
		/// IsRunning decides whether the stop button reads Stop or Cancel, and it hides Retry and
		/// Go Back while tasks run. The stop and retry buttons become the host's cancel and accept
		/// buttons.
		/// </summary>
		protected internal override void InitializePanel()
		{
			if (this.progressTimer != null)
			{
				this.progressTimer.Enabled = true;
			}
			this._errorNotice.Text = Localizer.smethod_0(this.isRenewal ? "UI_RenewalOnlineErrors" : "UI_ExtensionOnlineErrors", new object[0]);
			if (base.IsRunning)
			{
				this.stopButton = base.CreateButton("UI_Stop", 30);
			}
			else
			{
				this.stopButton = base.CreateButton("UI_Cancel", 30);
			}
			this.stopButton.Click += new EventHandler(this.StopButton_Click);
			this.retryButton = base.CreateDefaultButton("UI_Retry");
			this.retryButton.Click += new EventHandler(this.RetryButton_Click);
			this.retryButton.Visible = !base.IsRunning;
			this.backButton = base.CreateDefaultButton("UI_GoBack");
			this.backButton.Image = IconLibrary.GetLeftArrow();
			this.backButton.TextImageRelation = TextImageRelation.ImageBeforeText;
			this.backButton.Click += new EventHandler(this.BackButton_Click);
			this.backButton.Visible = !base.IsRunning;
			base.HostForm.CancelButton = this.stopButton;
			base.HostForm.AcceptButton = this.retryButton;
		}

		private void OnTaskCompleted(object sender, EventArgs e)
		{
			// A panel already removed from its parent ignores late completions.
			if (this.Parent == null)
			{
				return;
			}
			bool allDone = true;
			bool goBack = false;
			bool finish = false;
			foreach (ExtendOnlinePanel.ExtensionTask task in this.tasks)
			{
				if (task != null)
				{
					if (task.Operation != null && !task.Operation.method_0())
					{
						// Another completion is still to come, so the decision waits for the last
						// task.
						return;
					}
					// Precedence is any Canceled result, then any const_2, then all const_2 or
					// Valid; allDone only decides when neither flag is set, so it means every
					// task ended Valid. For example, {Valid, const_0} shows errors, and no
					// started tasks shows success.
					goBack |= (task.result == ValidationResult.Canceled);
					finish |= (task.result == ValidationResult.const_2);
					allDone &= (task.result == ValidationResult.const_2 || task.result == ValidationResult.Valid);
				}
			}
			if (goBack)
			{
				this.RequestTransition(ActivationChoice.GoBack);
				return;
			}
			if (finish)
			{
				this.RequestTransition(ActivationChoice.const_5);
				return;
			}
			if (allDone)
			{
				// BeginInvoke posts the view change to the thread that owns the control's handle.
				base.BeginInvoke(new MethodInvoker(this.ShowSuccess));
				return;
			}
			base.BeginInvoke(new MethodInvoker(this.ShowErrors));
		}

		private void ShowSuccess()
		{
			// The success label, progress bar, stop button and notice get the Default rule, and a
			// new OK button becomes the accept button that leads to Success.
			this.ApplyVisibilityRule(TriBool.Create(TriBoolValue.Default), new Control[]
			{
				this._successLabel,
				this._progressing,
				this.stopButton,
				this._extendingNotice
			});
			this.RefreshHost();
			Button button = this.CreateDefaultButton("UI_OK");
			button.Click += new EventHandler(this.OkButton_Click);
			this.HostForm.AcceptButton = button;
			button.Select();
		}

		private void ShowErrors()
		{
			// Resets the stop button to Cancel, shows the error panel with Retry and Go Back
			// through the Yes rule, and ends the marquee by switching to Blocks.
			this.stopButton.Text = Localizer.smethod_0("UI_Cancel", new object[0]);
			this.ApplyVisibilityRule(TriBool.Create(TriBoolValue.Yes), new Control[]
			{
				this._errorPanel,
				this.retryButton,
				this.backButton
			});
			this.retryButton.Select();
			this._progressing.Style = ProgressBarStyle.Blocks;
		}

		private void OkButton_Click(object sender, EventArgs e)
		{
			this.RequestTransition(ActivationChoice.Success);
		}

		private void StopButton_Click(object sender, EventArgs e)
		{
			// With no tasks, or with every operation reporting method_0 true, the panel cancels.
			// Otherwise it calls method_2 on each operation and stays open, so a second press
			// after they finish cancels.
			bool allDone = true;
			foreach (ExtendOnlinePanel.ExtensionTask task in this.tasks ?? new ExtendOnlinePanel.ExtensionTask[0])
			{
				allDone &= task.Operation.method_0();
			}
			if (allDone)
			{
				this.RequestTransition(ActivationChoice.Cancel);
				return;
			}
			foreach (ExtendOnlinePanel.ExtensionTask task in this.tasks)
			{
				task.Operation.method_2();
			}
		}

		private void ProgressTimer_Tick(object sender, EventArgs e)
		{
			// Wraps at Maximum, so the value cycles 1, 2 … 10 and then back to 0. The timer stops
			// once no operation is still running.
			this._progressing.Increment(1);
			if (this._progressing.Value == this._progressing.Maximum)
			{
				this._progressing.Value = this._progressing.Minimum;
			}
			foreach (ExtendOnlinePanel.ExtensionTask task in this.tasks)
			{
				if (task.Operation != null && !task.Operation.method_0())
				{
					return;
				}
			}
			this.progressTimer.Enabled = false;
			this._progressing.Value = this._progressing.Minimum;
		}

		private void BackButton_Click(object sender, EventArgs e)
		{
			this.RequestTransition(ActivationChoice.GoBack);
		}

		private void RetryButton_Click(object sender, EventArgs e)
		{
			// Undoes ShowErrors and restarts the progress display. RefreshTasks then restarts only
			// the tasks that ended with a result other than Valid or const_2.
			this.stopButton.Text = Localizer.smethod_0("UI_Stop", new object[0]);
			this.ApplyVisibilityRule(TriBool.Create(TriBoolValue.No), new Control[]
			{
				this._errorPanel,
				this.retryButton,
				this.backButton
			});
			if (this.progressTimer != null)
			{
				this.progressTimer.Enabled = true;
			}
			else
			{
				this._progressing.Style = ProgressBarStyle.Marquee;
			}
			this.RefreshTasks();
		}

		private void _details_Click(object sender, EventArgs e)
		{
			// Wraps the single record from the session's method_23 in a collection and opens an
			// ErrorReportPanel over it.
			ValidationRecordCollection r = new ValidationRecordCollection(new ValidationRecord[]
			{
				this.HostForm.LicenseSession.method_23()
			});
			this.NavigateTo(new ErrorReportPanel(null, null, Localizer.smethod_0("UI_ErrorsConnectingToServer", new object[0]), r, true), null);
		}

		protected internal override void OnVisibleChanged(bool visible)
		{
			base.OnVisibleChanged(visible);
			// Tasks start only when the panel becomes visible while isRunning is set.
			if (this.isRunning && visible)
			{
				this.RefreshTasks();
			}
		}
	}
}
