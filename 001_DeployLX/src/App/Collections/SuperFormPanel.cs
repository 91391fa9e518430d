/*
 * Base class for the pages shown inside a SuperForm host during licensing. It holds the Limit the
 * page presents and hands layout, dialogs, navigation and license actions to HostForm. Subclasses
 * must override InitializePanel, and may override the hooks OnSessionLoaded, OnBeforeShow and
 * OnVisibleChanged. RaiseRefreshed moves to the UI thread, re-themes this panel's controls
 * recursively and then repaints. Painting uses the host theme's panel image when there is one and
 * a radial gradient otherwise. Most helpers dereference HostForm without a null check, so it must
 * be assigned before a page builds its buttons or shows dialogs.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO;
using System.Windows.Forms;
using DeployLX.Licensing.v5;
using LicenseAttributes;
using LimitEvents;
using Localization;

namespace App.Collections
{
	internal class SuperFormPanel : UserControl
	{
		/// <summary>
		/// Written by NavigateTo just before the host shows the next page. Nothing in this class
		/// reads them back.
		/// </summary>
		internal ActivationCallback PendingCallback;
		internal bool CloseAfterCallback;
		private EventHandler refreshed;
		private Limit license;
		private bool isReadOnly;
		/// <summary>
		/// Starts true, and nothing in this class clears it. ActivateOnlinePanel reads it to pick
		/// its button layout and to decide whether showing the page starts activation.
		/// </summary>
		internal bool isRunning = true;
		private bool autoClose = true;

		/// <summary>
		/// Turns on double-buffered user painting so PaintBackgroundImage controls every pixel. The
		/// font is the first available of Segoe UI and Tahoma at 9pt, and the inherited font is
		/// kept if CreateFirstAvailableFont returns null.
		/// </summary>
		protected SuperFormPanel(Limit license)
		{
			Application.EnableVisualStyles();
			this.license = license;
			this.SetStyle(ControlStyles.ContainerControl | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
			this.Size = new Size(684, 421);
			this.BackColor = SuperFormTheme.DefaultBaseColor;
			this.DockPadding.All = 8;
			this.SetStyle(ControlStyles.SupportsTransparentBackColor, false);
			this.BackgroundImageLayout = ImageLayout.None;
			this.AutoScaleMode = AutoScaleMode.Dpi;
			this.Font = SuperForm.CreateFirstAvailableFont(9f, FontStyle.Regular, new string[] { "Segoe UI", "Tahoma" }) ?? this.Font;
		}

		private SuperFormPanel() : this(null)
		{
		}

		public SuperForm HostForm { get; internal set; }

		public Limit License
		{
			get { return license; }
		}

		/// <summary>
		/// The setter also pins support on the host, but only if a host is already attached.
		/// Setting it earlier changes the field alone.
		/// </summary>
		public virtual bool IsReadOnly
		{
			get { return isReadOnly; }
			set
			{
				isReadOnly = value;
				if (HostForm != null)
					HostForm.SetSupportPinned(value);
			}
		}

		public bool IsRunning
		{
			get { return isRunning; }
		}

		public bool AutoClose
		{
			get { return autoClose; }
			set { autoClose = value; }
		}

		/// <summary>
		/// Callable from any thread. Invoke blocks the caller until OnRefreshed has run on the UI
		/// thread.
		/// </summary>
		protected internal virtual void RaiseRefreshed(EventArgs e)
		{
			if (this.InvokeRequired)
			{
				this.Invoke(new EventHandler(OnRefreshed), new object[] { this, e });
				return;
			}
			OnRefreshed(this, e);
		}

		/// <summary>
		/// The theme is applied before subscribers run, so they see re-colored controls.
		/// Invalidate(true) then repaints the child controls as well.
		/// </summary>
		private void OnRefreshed(object sender, EventArgs e)
		{
			ApplyTheme();
			if (refreshed != null)
				refreshed(this, e);
			this.Invalidate(true);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			PaintBackgroundImage(e);
		}

		/// <summary>
		/// The base background and paint run first, and the backdrop is drawn over them. The themed
		/// image is drawn at 0,0 using a source rectangle that starts at the parent's location, or
		/// at this panel's own location when it has no parent.
		/// </summary>
		internal void PaintBackgroundImage(PaintEventArgs e)
		{
			base.OnPaintBackground(e);
			base.OnPaint(e);

			Image backdrop = null;
			if (HostForm != null && HostForm.Theme != null)
				backdrop = HostForm.SelectImage(HostForm.Theme.Images["Panel", new string[] { "Base" }], null);

			if (backdrop != null)
			{
				Point origin = this.Parent == null ? this.Location : this.Parent.Location;
				e.Graphics.DrawImage(backdrop, 0, 0, new Rectangle(origin.X, origin.Y, this.Width, this.Height), GraphicsUnit.Pixel);
			}
			else
			{
				// Fallback gradient. For the default 684x421 panel, the ellipse is 700x600 at
				// (284,121), so its centre is (634,421), on the bottom edge. The centre colour
				// fades to transparent at the ellipse rim, lighting the lower right.
				Rectangle bounds = new Rectangle(this.Width - 400, this.Height - 300, 700, 600);
				using (GraphicsPath path = new GraphicsPath())
				{
					path.AddEllipse(bounds);
					using (PathGradientBrush brush = new PathGradientBrush(path))
					{
						brush.CenterColor = GetThemeColor(Color.FromArgb(119, 145, 191), "PanelFade", new string[] { "BaseLight", "Base" });
						brush.SurroundColors = new Color[] { Color.Transparent };
						e.Graphics.FillPath(brush, path);
					}
				}
			}

			if (this.DesignMode)
				e.Graphics.FillRectangle(Brushes.Black, new Rectangle(0, this.Height - 21, 170, 21));
		}

		protected internal virtual void OnSessionLoaded(LicenseContext session)
		{
		}

		/// <summary>
		/// Throws on purpose, so a subclass that forgets to override it fails on first use instead
		/// of showing an empty page.
		/// </summary>
		protected internal virtual void InitializePanel()
		{
			throw new NotSupportedException("You must override InitializePanel. Do not call base.InitializePanel.");
		}

		/// <summary>
		/// Called with either value of visible. It focuses the host's AcceptButton whenever that is
		/// a Control.
		/// </summary>
		protected internal virtual void OnVisibleChanged(bool visible)
		{
			Control accept = HostForm.AcceptButton as Control;
			if (accept != null)
				accept.Focus();
		}

		/// <summary>
		/// Width comes from measuring the text on a 1x1 scratch bitmap. At a scale factor of 1,
		/// text 120.3px wide becomes 121+20=141px, and text 80px wide is raised to the 95px
		/// minimum. HotkeyPrefix.Show keeps an '&amp;' mnemonic marker out of the measured width.
		/// </summary>
		protected Button CreateButton(string key, int position)
		{
			SkinnedButton button = new SkinnedButton();
			button.Height = (int)(27f * DpiScale.Factor.Height);
			button.Top = 2;
			button.Name = key;
			button.Text = Localizer.GetString(key);

			using (Bitmap bitmap = new Bitmap(1, 1, PixelFormat.Format32bppArgb))
			using (Graphics graphics = Graphics.FromImage(bitmap))
			{
				StringFormat format = new StringFormat(StringFormat.GenericTypographic);
				format.HotkeyPrefix = HotkeyPrefix.Show;
				SizeF size = graphics.MeasureString(button.Text, this.Font, HostForm.Width, format);
				float minWidth = 95f * DpiScale.Factor.Width;
				if (size.Width > minWidth)
					button.Width = (int)Math.Ceiling(size.Width) + (int)(20f * DpiScale.Factor.Width);
				else
					button.Width = (int)minWidth;
			}

			PlaceControl(button, position);
			return button;
		}

		protected Button CreateDefaultButton(string key)
		{
			return CreateButton(key, -1);
		}

		/// <summary>
		/// With a key, the localized string is shown, and text is used only as the link URL. With a
		/// null key, text serves as both.
		/// </summary>
		protected Label CreateLabel(string key, string text, Image image, int position)
		{
			ThemeLabel label = new ThemeLabel();
			label.Text = key == null ? text : Localizer.GetString(key);
			label.SetLinkUrl(text);
			label.Image = image;
			label.AutoSize = true;
			label.TextAlign = ContentAlignment.MiddleLeft;
			label.BackColor = Color.Transparent;
			label.SetColorNames(new string[] { "FooterLinkText", "FooterText" });
			label.Top = -1;

			PlaceControl(label, position);
			// The natural width must be read after PlaceControl while AutoSize is still on. Only
			// then is the size frozen at height 32 and that width plus 8.
			int width = label.Width;
			label.AutoSize = false;
			label.Height = 32;
			label.Width = width + 8;
			label.Top = 0;
			return label;
		}

		protected Label CreateDefaultLabel(string key, string text, Image image)
		{
			return CreateLabel(key, text, image, -1);
		}

		protected void PlaceControl(Control control, int position)
		{
			HostForm.AddControlPanelItem(control, position);
		}

		protected void RefreshHost()
		{
			HostForm.ResetControlPanel();
		}

		protected void ShowMessage(string title, string message)
		{
			HostForm.SetHeader(title, message);
		}

		protected void RequestTransition(ActivationChoice choice)
		{
			HostForm.CloseWithResult(choice);
		}

		/// <summary>
		/// License is cast with as, so a Limit that is not an ILicenseTarget passes a null target
		/// to ExecuteAction.
		/// </summary>
		public void RunAction(string action, ActivationCallback callback, bool closeAfter)
		{
			QueueAction(License as ILicenseTarget, action, callback, closeAfter);
		}

		public void RunAction(string action, ActivationCallback callback)
		{
			RunAction(action, callback, false);
		}

		public void QueueAction(ILicenseTarget target, string action, ActivationCallback callback, bool closeAfter)
		{
			HostForm.LicenseSession.ExecuteAction(target, action, callback, closeAfter);
		}

		/// <summary>
		/// The callback fields are set before ShowPage so they are already in place when the new
		/// page comes up. The explicit Control3 cast throws InvalidCastException for a panel that
		/// is not one.
		/// </summary>
		protected void NavigateTo(SuperFormPanel panel, ActivationCallback callback, bool closeAfter)
		{
			PendingCallback = callback;
			CloseAfterCallback = closeAfter;
			HostForm.ShowPage((Control3)panel, true);
		}

		protected void NavigateTo(SuperFormPanel panel, ActivationCallback callback)
		{
			NavigateTo(panel, callback, false);
		}

		protected internal virtual void OnBeforeShow()
		{
		}

		protected DialogResult ShowFormDialog(Form form)
		{
			return HostForm.ShowChildDialog(form);
		}

		protected DialogResult ShowErrorDialog(string message, Exception exception, string title, MessageSeverity severity, MessageBoxButtons buttons)
		{
			// Off the UI thread, the call re-enters itself through Invoke and returns the dialog
			// result to the caller, so the host form is touched on the UI thread only.
			if (this.InvokeRequired)
				return (DialogResult)this.Invoke(new ErrorDialogDelegate(ShowErrorDialog), new object[] { message, exception, title, severity, buttons });

			// The host's backdrop is blurred before the box opens, so the dialog sits over a
			// dimmed page.
			HostForm.ApplyBlurredBackdrop();

			MessageBoxEx box = MessageBoxEx.CreateForException(this, message, exception, title, severity, buttons);
			box.TransparentStyle = true;
			return ShowFormDialog(box);
		}

		/// <summary>
		/// Returns DialogResult.None without showing anything if this panel or the host is
		/// disposed. A null title falls back to a resource key before the call is marshalled, so
		/// the re-entered call sees the default.
		/// </summary>
		protected DialogResult ShowValidationDialog(string details, string message, string title, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, MessageSeverity severity, object context)
		{
			if (!this.IsDisposed && !HostForm.IsDisposed)
			{
				if (title == null)
					title = "UI_ValidationNoticeTitle";

				if (this.InvokeRequired)
					return (DialogResult)this.Invoke(new ValidationDialogDelegate(ShowValidationDialog), new object[] { details, message, title, buttons, icon, defaultButton, severity, context });

				using (MessageBoxEx box = new MessageBoxEx(details, message, title, buttons, icon, defaultButton, severity, context))
				{
					box.TransparentStyle = true;
					return ShowFormDialog(box);
				}
			}
			return DialogResult.None;
		}

		/// <summary>
		/// Callers such as ImportLicenseFile pass a resource key as message.
		/// </summary>
		protected DialogResult ShowNotice(string message, string title, MessageBoxButtons buttons, MessageBoxIcon icon)
		{
			return ShowValidationDialog(null, message, title, buttons, icon, MessageBoxDefaultButton.Button1, MessageSeverity.Normal, null);
		}

		protected void ApplyVisibilityRule(TriBool visible, Control[] controls)
		{
			HostForm.SetControlsVisible(visible, controls);
		}

		/// <summary>
		/// Does nothing without a host. Otherwise it sets the panel colour and then walks every
		/// child control.
		/// </summary>
		protected internal virtual void ApplyTheme()
		{
			if (HostForm == null)
				return;

			this.BackColor = HostForm.Theme.Colors["Panel", new string[] { "Base" }];
			ApplyThemeToControls(this.Controls, this, false);
		}

		/// <summary>
		/// Text defaults to the theme's Text colour, or white. Inside a SkinnedPanel, inGlassPanel
		/// turns true, and that panel and all its nested panels use GlassPanelText, or black. Only
		/// Panel children are recursed into, so labels inside other container types keep their
		/// colours.
		/// </summary>
		private void ApplyThemeToControls(Control.ControlCollection controls, Control parent, bool inGlassPanel)
		{
			Color textColor = GetThemeColor(Color.White, "Text", new string[0]);
			if (parent is SkinnedPanel | inGlassPanel)
			{
				textColor = GetThemeColor(Color.Black, "GlassPanelText", new string[0]);
				inGlassPanel = true;
			}

			foreach (Control control in controls)
			{
				ThemeLabel label = control as ThemeLabel;
				if (label != null)
				{
					control.ForeColor = textColor;
					// ThemeFont.Normal, and any value not listed, leaves the label's current font
					// in place.
					switch (label.GetThemeFont())
					{
						case ThemeFont.Bold:
							control.Font = HostForm.BoldFont;
							break;
						case ThemeFont.Medium:
							control.Font = HostForm.LargeFont;
							break;
						case ThemeFont.Title:
							control.Font = HostForm.LightTitleFont;
							break;
						case ThemeFont.Header:
							control.Font = HostForm.BoldLargeFont;
							break;
						case ThemeFont.Field:
							control.Font = HostForm.ExtraLargeFont;
							break;
						case ThemeFont.Normal:
							break;
					}

					// The first colour name is looked up first, and the whole array is passed as
					// fallbacks. If none resolves, the glass or normal text colour stays.
					if (label.GetColorNames() != null && label.GetColorNames().Length != 0)
						control.ForeColor = GetThemeColor(textColor, label.GetColorNames()[0], label.GetColorNames());

					ShadowLabel shadowLabel = label as ShadowLabel;
					if (shadowLabel != null)
					{
						// Shadows are turned off only when the setting is exactly "false". A
						// missing or any other value keeps them on with the theme shadow colour.
						if (GetThemeSetting("UseTextDropShadows", "true") == "false")
							shadowLabel.GetShadow().SetEnabled(false);
						else
							shadowLabel.GetShadow().SetColor(GetThemeColor(Color.Black, "TextShadowColor", new string[0]));
					}
				}

				if (control is RadioButton)
					control.ForeColor = textColor;
				else if (control is CheckBox)
					control.ForeColor = textColor;

				if (control is SkinnedButton)
				{
					((SkinnedButton)control).SetSkin(HostForm.Theme.ButtonSkin);
				}
				else if (control is Panel)
				{
					SkinnedPanel skinnedPanel = control as SkinnedPanel;
					if (skinnedPanel != null && HostForm != null)
						skinnedPanel.SetSkin(HostForm.Theme.Images["GlassPanelSkin"]);
					ApplyThemeToControls(control.Controls, control, inGlassPanel);
				}
			}
		}

		/// <summary>
		/// Color.Empty from the theme means the name and all fallbacks are missing, so defaultColor
		/// is returned. An explicitly transparent theme colour is not Color.Empty and is returned
		/// as-is.
		/// </summary>
		protected Color GetThemeColor(Color defaultColor, string name, string[] fallbackNames)
		{
			if (HostForm == null)
				return defaultColor;

			Color color = HostForm.Theme.Colors[name, fallbackNames];
			if (color == Color.Empty)
				return defaultColor;
			return color;
		}

		protected string GetThemeSetting(string name, string defaultValue)
		{
			if (HostForm == null)
				return defaultValue;

			if (HostForm.Theme.Settings.Keys.Contains(name))
				return HostForm.Theme.Settings[name];
			return defaultValue;
		}

		/// <summary>
		/// Ctrl+Alt+F10 imports a license file, and Ctrl+Alt+F11 forces an online check. Other keys
		/// are ignored.
		/// </summary>
		protected internal virtual void OnHotKeyPressed(object sender, KeyEventArgs e)
		{
			if (e.KeyData == (Keys.F10 | Keys.Control | Keys.Alt))
			{
				ImportLicenseFile();
				return;
			}
			if (e.KeyData == (Keys.F11 | Keys.Control | Keys.Alt))
				ForceOnlineSync();
		}

		protected virtual void ForceOnlineSync()
		{
			// Caching is turned off and the license file is reloaded before revalidation, so every
			// limit checks afresh; no limit here validates online.
			if (License != null && License.GetLicense().CanForceOnline())
			{
				LicenseContext session = HostForm.LicenseSession;
				session.GetRequestInfo().SetForceOnline(true);
				session.SetUseCache(false);
				session.LoadLicenseFile(License.GetLicense().GetLicenseFile(), null);
				RequestTransition(ActivationChoice.Revalidate);
			}
		}

		/// <summary>
		/// The file is parsed before anything is copied, so an unreadable file lands in the catch
		/// block with nothing written. If the target exists, only Yes overwrites it. No and Cancel
		/// both return without changes. After saving, the same parsed file is loaded into the
		/// session and the host revalidates.
		/// </summary>
		protected virtual void ImportLicenseFile()
		{
			using (OpenFileDialog dialog = new OpenFileDialog())
			{
				dialog.Title = Localizer.GetString("UI_SelectLicenseFile");
				dialog.Filter = string.Format("{0} (*.lic)|*.lic;*.lic.xml", Localizer.GetString("UI_LicenseFiles"));
				if (dialog.ShowDialog(this) == DialogResult.OK)
				{
					try
					{
						LicenseFile file = new LicenseFile(dialog.FileName);
						string target = Path.Combine(AppPaths.GetLicenseFolder(), Path.GetFileName(dialog.FileName));
						if (File.Exists(target) && ShowNotice("UI_LicenseFileExists", null, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation) != DialogResult.Yes)
							return;

						file.SaveTo(target, false, LicenseFormat.Default, false, true);
						HostForm.LicenseSession.LoadLicenseFile(file, null);
						RequestTransition(ActivationChoice.Revalidate);
					}
					catch (Exception ex)
					{
						ShowErrorDialog(null, ex, null, MessageSeverity.Normal, MessageBoxButtons.OK);
					}
				}
			}
		}

		protected virtual void ShowEula()
		{
			RunAction("EULA", null);
		}

		/// <summary>
		/// Adds nothing when the license has no agreement. Because a key is given, "#" is not
		/// displayed and only becomes the label's link URL.
		/// </summary>
		protected void AddLicenseAgreementLink()
		{
			if (License.GetLicense().GetLicenseAgreement() == null)
				return;

			Label link = CreateDefaultLabel("UI_LicenseAgreement", "#", IconLibrary.GetLicenseAgreementIcon());
			link.Left = HostForm.ContentLeft + 4;
			link.BringToFront();
			link.Click += new EventHandler(LicenseAgreementLink_Click);
		}

		private void LicenseAgreementLink_Click(object sender, EventArgs e)
		{
			ShowEula();
		}

		/// <summary>
		/// Does nothing unless License implements IProductSource. The product URL is resolved
		/// against the current session before it opens.
		/// </summary>
		protected virtual void OpenProductPage()
		{
			IProductSource source = License as IProductSource;
			if (source != null)
				ClipboardHelper.OpenUrl(Toolbox.ResolveUrl(source.GetProductUrl(), HostForm.LicenseSession).ToString(), true);
		}

		private delegate DialogResult ErrorDialogDelegate(string message, Exception exception, string title, MessageSeverity severity, MessageBoxButtons buttons);

		private delegate DialogResult ValidationDialogDelegate(string details, string message, string title, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, MessageSeverity severity, object context);
	}
}
