/*
 * Runs online activation for an ActivationLimit. While isRunning, showing the page starts an HTTP
 * request job, with progress shown as a marquee or, if that style can't be set, as blocks stepped
 * by a timer. When the job stops, _requestJob_WorkerStopped looks at its status. Canceled and
 * Refresh leave the page, success shows an OK button, and any other status shows Retry, Go Back
 * and Details. The success and error layouts are applied through BeginInvoke. Stop cancels a
 * running job or, once the job is done, returns to the first panel, and destroying the handle
 * stops any job still running.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using App.Collections;
using LicenseEvents;
using LimitEvents;
using Localization;

namespace DeployLX.Licensing.v5
{
	internal class ActivateOnlinePanel : Control3
	{
		/// <summary>
		/// Replaced by each StartActivation call. The stop handler, the timer and the status switch
		/// all read the latest job.
		/// </summary>
		OnlineActivationJob _requestJob;
		/// <summary>
		/// Stays null unless setting the Marquee style throws. Every use checks for null first.
		/// </summary>
		System.Windows.Forms.Timer _timer;
		private System.Windows.Forms.Button _goBack;
		private System.Windows.Forms.Button _stop;
		private System.Windows.Forms.Button _retry;
		private System.Windows.Forms.ProgressBar _progressing;
		private ShadowLabel _activatingNotice;
		private Panel _errorPanel;
		private ShadowLabel _errorNotice;
		private Button _details;
		private PictureBox _errorImage;
		private ShadowLabel _successLabel;

		public ActivateOnlinePanel(ActivationLimit activationLimit) : base(activationLimit)
		{
			this.InitializeComponent();

			// If assigning Marquee throws, the page falls back to a one-second timer that steps
			// the bar through its 10 blocks.
			try
			{
				_progressing.Style = ProgressBarStyle.Marquee;
			}
			catch
			{
				this._timer = new System.Windows.Forms.Timer();
				this._timer.Interval = 1000;
				this._timer.Tick += new EventHandler(timer_Tick);
			}

			this._errorImage.Image = IconLibrary.GetErrorIcon();
		}

		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#region Initialize Components
		private void InitializeComponent()
		{
			this._progressing = new System.Windows.Forms.ProgressBar();
			this._activatingNotice = new ShadowLabel();
			_errorPanel = new System.Windows.Forms.Panel();
			_errorImage = new System.Windows.Forms.PictureBox();
			_details = new SkinnedButton();
			_errorNotice = new ShadowLabel();
			this._successLabel = new ShadowLabel();
			_errorPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(_errorImage)).BeginInit();
			this.SuspendLayout();
			// 
			// _progressing
			// 
			this._progressing.Location = new System.Drawing.Point(146, 160);
			this._progressing.Maximum = 10;
			this._progressing.Name = "_progressing";
			this._progressing.Size = new System.Drawing.Size(392, 23);
			this._progressing.Scale(DpiScale.Factor);
			this._progressing.TabIndex = 0;
			// 
			// _activatingNotice
			// 
			this._activatingNotice.AutoSize = true;
			this._activatingNotice.BackColor = System.Drawing.Color.Transparent;
			this._activatingNotice.Location = new System.Drawing.Point(147, 131);
			this._activatingNotice.Name = "_activatingNotice";
			this._activatingNotice.Size = new System.Drawing.Size(0, 13);
			this._activatingNotice.TabIndex = 1;
			this._activatingNotice.SetThemeFont(ThemeFont.Medium);
			this._activatingNotice.Scale(DpiScale.Factor);
			// 
			// _errorPanel
			// 
			_errorPanel.BackColor = System.Drawing.Color.Transparent;
			_errorPanel.Controls.Add(this._errorImage);
			_errorPanel.Controls.Add(this._details);
			_errorPanel.Controls.Add(this._errorNotice);
			_errorPanel.Location = new System.Drawing.Point(146, 212);
			_errorPanel.Name = "_errorPanel";
			_errorPanel.Size = new System.Drawing.Size(395, 116);
			_errorPanel.TabIndex = 3;
			_errorPanel.Scale(DpiScale.Factor);
			_errorPanel.Visible = false;
			// 
			// _errorImage
			// 
			this._errorImage.Location = new System.Drawing.Point(0, 0);
			this._errorImage.Name = "_errorImage";
			this._errorImage.Size = new System.Drawing.Size(48, 48);
			this._errorImage.TabIndex = 6;
			this._errorImage.TabStop = false;
			// 
			// _details
			// 
			this._details.Location = new System.Drawing.Point(297, 88);
			this._details.Name = "_details";
			this._details.Size = new System.Drawing.Size(95, 26);
			this._details.TabIndex = 5;
			this._details.Text = "#UI_Details";
			this._details.Click += new System.EventHandler(this._details_Click);
			this._details.Scale(DpiScale.Factor);
			// 
			// _errorNotice
			// 
			this._errorNotice.Cursor = System.Windows.Forms.Cursors.Default;
			this._errorNotice.Location = new System.Drawing.Point(54, 0);
			this._errorNotice.Name = "_errorNotice";
			this._errorNotice.Size = new System.Drawing.Size(341, 72);
			this._errorNotice.TabIndex = 2;
			this._errorNotice.Text = "#UI_ActivationOnlineErrors";
			this._errorNotice.SetLinkUrl(null);
			this._errorNotice.SetThemeFont(ThemeFont.Medium);
			this._errorNotice.Scale(DpiScale.Factor);
			// 
			// _successLabel
			// 
			this._successLabel.AutoSize = true;
			this._successLabel.BackColor = System.Drawing.Color.Transparent;
			this._successLabel.Location = new System.Drawing.Point(147, 131);
			this._successLabel.Name = "_successLabel";
			this._successLabel.Size = new System.Drawing.Size(115, 15);
			this._successLabel.TabIndex = 4;
			this._successLabel.Text = "#UI_ActivationSuccess";
			this._successLabel.SetThemeFont(ThemeFont.Medium);
			this._successLabel.Visible = false;
			// 
			// ActivateOnlinePanel
			// 
			this.Controls.Add(this._successLabel);
			this.Controls.Add(this._errorPanel);
			this.Controls.Add(this._activatingNotice);
			this.Controls.Add(this._progressing);
			this.Name = "ActivateOnlinePanel";
			this._errorPanel.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this._errorImage)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		/// <summary>
		/// A job still running is stopped once the window is gone, so it doesn't outlive the page.
		/// </summary>
		protected override void DestroyHandle()
		{
			base.DestroyHandle ();

			if (this._requestJob != null && !this._requestJob.IsStopped)
				this._requestJob.Stop();
		}

		/// <summary>
		/// Each call starts a fresh job with the host's session. _requestJob_WorkerStopped is
		/// registered as the handler for when it stops.
		/// </summary>
		protected void StartActivation()
		{
			ActivationLimit lim = this.License as ActivationLimit;
			this._activatingNotice.Text = Localizer.GetString("UI_ActivatingOnlineNotice");
			this._requestJob = lim.RequestViaHttp(this.HostForm.LicenseSession, true, null, new System.EventHandler(this._requestJob_WorkerStopped));
            if (this._timer != null) this._timer.Enabled = true;
		}

        /// <summary>
        /// The Stop/Cancel button label and the visibility of Retry and Go Back depend on whether
        /// the page opens while the job is running. Esc maps to Stop/Cancel and Enter to Retry.
        /// </summary>
        protected internal override void InitializePanel()
        {
            if (IsRunning)
            {
                this._stop = this.CreateButton("UI_Stop", 30);
            }
            else
            {
                this._stop = this.CreateButton("UI_Cancel", 30);
            }
            this._stop.Click += new System.EventHandler(_stop_Click);

            this._retry = this.CreateDefaultButton("UI_Retry");
            this._retry.Click += new System.EventHandler(this._retry_Click);
            this._retry.Visible = !IsRunning;

			this._goBack = this.CreateDefaultButton("UI_GoBack");
			this._goBack.Image = IconLibrary.GetLeftArrow();
			this._goBack.TextImageRelation = TextImageRelation.ImageBeforeText;
			this._goBack.Click += new System.EventHandler(this._goBack_Click);
			this._goBack.Visible = !IsRunning;

			this.HostForm.CancelButton = this._stop;
			this.HostForm.AcceptButton = this._retry;
		}

		/// <summary>
		/// A page already removed from its parent ignores the result. Canceled returns to the first
		/// panel, Refresh revalidates, Success switches to the success layout, and every other
		/// status shows the error layout.
		/// </summary>
		private void _requestJob_WorkerStopped(object sender, System.EventArgs e)
		{
			if (this.Parent == null) return;

			switch (this._requestJob.Status)
			{
				case ValidationResult.Canceled:
				{
					this.RequestTransition(ActivationChoice.GoToFirstPanel);
					break;
				}

				case ValidationResult.Refresh:
				{
					this.RequestTransition(ActivationChoice.Revalidate);
					break;
				}

				case ValidationResult.Success:
				{
					this.BeginInvoke(new System.Windows.Forms.MethodInvoker( this._requestJob_WorkerStopped_Success ));
					break;
				}

				default:
				{
					this.BeginInvoke(new System.Windows.Forms.MethodInvoker( this._requestJob_WorkerStopped_ErrorsOccurred ));
					break;
				}
			}
		}

		private void _requestJob_WorkerStopped_Success()
		{
			// The OK button is created after RefreshHost, then made the AcceptButton and focused,
			// so Enter closes with success.
			this.ApplyVisibilityRule(TriBool.Create(TriBoolValue.Default), new Control[] { this._successLabel, this._progressing, this._stop, this._activatingNotice });

			this.RefreshHost();
			
			Button accept = this.CreateDefaultButton("UI_OK");
			accept.Click += new System.EventHandler(this._acceptButton_Click);
			this.HostForm.AcceptButton = accept;
			accept.Select();
		}

		private void _requestJob_WorkerStopped_ErrorsOccurred()
		{
			// The job has stopped, so _stop now navigates away rather than stopping anything.
			// Its label changes to match.
			this._stop.Text = Localizer.GetString("UI_Cancel");
			// Switching the bar to Blocks stops the marquee, and the timer has already turned
			// itself off once the job stopped.
			this.ApplyVisibilityRule(TriBool.Create(TriBoolValue.Yes), new Control[] { _errorPanel, this._retry, this._goBack });
			this._retry.Select();
			_progressing.Style = ProgressBarStyle.Blocks;
		}

		private void _retry_Click(object sender, System.EventArgs e)
		{
			// Retry puts the page back into the running layout before the new job starts, so
			// _stop stops the job again.
			this._stop.Text = Localizer.GetString("UI_Stop");
			// retry
			this.ApplyVisibilityRule(TriBool.Create(TriBoolValue.No), new Control[] { this._errorPanel, this._retry, this._goBack });
			// The timer is re-enabled, or the Marquee style is restored, because the error path
			// set the bar to Blocks.
			if (this._timer != null) this._timer.Enabled = true;
			else _progressing.Style = ProgressBarStyle.Marquee;
			this.StartActivation();
		}

		private void _details_Click(object sender, System.EventArgs e)
		{
			// Subscribers to OnBeforeErrorMessageShow can mark the event handled, and then no
			// error page is shown.
			LicenseEventArgs evtParams = new LicenseEventArgs(this.License.GetLicense(), this.HostForm.LicenseSession, this.HostForm.LicenseSession.LastRegisterRecord);
			EventBroker.OnBeforeErrorMessageShow(evtParams);

			if (evtParams.IsHandled()) return;

			// The error page lists only the session's last register record.
			ValidationRecordCollection coll = new ValidationRecordCollection(new ValidationRecord[] { this.HostForm.LicenseSession.LastRegisterRecord });
			this.NavigateTo(new ErrorReportPanel(null, null,
				Localizer.GetString("UI_ErrorsConnectingToServer"), coll, true), null);
		}

		private void _acceptButton_Click(object sender, EventArgs e)
		{
			this.RequestTransition((ActivationChoice.CloseWithSuccessAndClearData | ActivationChoice.CloseWithSuccess));
		}

		private void _goBack_Click(object sender, EventArgs e)
		{
			this.RequestTransition(ActivationChoice.GoToFirstPanel);
		}

		/// <summary>
		/// The bar counts 1 to 10, and on reaching Maximum 10 it wraps to 0. Once the job has
		/// stopped, the timer turns itself off and the bar resets to empty.
		/// </summary>
		private void timer_Tick(object sender, EventArgs e)
		{
			_progressing.Increment(1);
			if (_progressing.Value == _progressing.Maximum) _progressing.Value = _progressing.Minimum;

			if (this._requestJob.IsStopped)
			{
				_timer.Enabled = false;
				_progressing.Value = _progressing.Minimum;
			}
		}

		/// <summary>
		/// With a job running, this only stops it, and the stop handler then chooses the layout.
		/// With no job, or one already stopped, it leaves for the first panel.
		/// </summary>
		private void _stop_Click(object sender, System.EventArgs e)
		{
			if (this._requestJob != null && !this._requestJob.IsStopped)
			{
				_requestJob.Stop();
			}
			else
			{
				this.RequestTransition(ActivationChoice.GoToFirstPanel);
			}
		}

        /// <summary>
        /// The base call focuses the host's accept button first. Activation then starts each time
        /// the page becomes visible while isRunning is set.
        /// </summary>
        protected internal override void OnVisibleChanged(bool visible)
        {
            base.OnVisibleChanged(visible);
            if (isRunning && visible)
            {
                this.StartActivation();
            }
        }
	}
}
