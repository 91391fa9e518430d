/*
 * Hosts the licensing wizard in a fixed dialog: a header, a host panel that shows one page (a
 * Control3) at a time, a footer control panel that pages fill with buttons, and a collapsible
 * support panel. ShowPage swaps pages and, when asked, pushes the old one onto pageStack. With
 * form effects on, it captures the client area before and after the swap so the overlay can fade
 * between them; while the form is hidden it keeps the request for SetVisibleCore to replay.
 * CloseWithResult pops the stack, hands the result to a callback set by WaitForPageResult, then
 * reshows the popped page or closes the form. Theme changes are debounced on a timer and applied
 * by ApplyTheme, and the entry points that can be called from another thread re-invoke themselves
 * on the form's thread.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Security.Permissions;
using System.Threading;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	internal sealed class SuperForm : Form
	{
		/// <summary>
		/// Blank page shown until the first real page arrives; ShowPage never pushes it onto
		/// pageStack.
		/// </summary>
		private readonly StartPage startPage;

		/// <summary>
		/// A child of the form that fades from one captured bitmap to another; its completion event
		/// lets the new page finish becoming visible.
		/// </summary>
		private readonly TransitionOverlay transitionOverlay;

		/// <summary>
		/// The page that last took the host panel, or null after ShowPage(null). Hot keys, help,
		/// closing and activation all go through it.
		/// </summary>
		private App.Collections.Control3 currentPage;

		private GradientPanel _supportPanel;

		private GradientPanel _supportLabelGradient;

		private ShadowLabel _supportLabel;

		private GradientPanel _headerPanel;

		private GradientPanel _headerPanelSplitter;

		private ShadowLabel _titleLabel;

		private ShadowLabel _subTitleLabel;

		private BufferedPanel _hostPanel;

		private BufferedPanel _clientPanel;

		private GradientPanel _bottomPanel;

		private GradientPanel _controlPanel;

		private LogoPictureBox _logoImage;

		private SkinnedButton _helpIcon;

		/// <summary>
		/// One-shot timer that is re-armed on each theme change.
		/// </summary>
		private System.Threading.Timer themeTimer;

		private readonly LicenseAttributes.LicenseContext licenseSession;

		private Font largeFont;

		private Font extraLargeFont;

		private Font codeFont;

		private Font lightTitleFont;

		private Font boldLargeFont;

		private Font boldFont;

		private DropShadow shadow;

		/// <summary>
		/// Result of the last CloseWithResult, with the DontShowAgain bit stripped;
		/// WaitForPageResult returns it when no page is stacked.
		/// </summary>
		private LimitEvents.ActivationChoice lastResult;

		/// <summary>
		/// Guards the extra Activate call in OnActivated so it happens once per handle;
		/// DestroyHandle clears it.
		/// </summary>
		private bool activated;

		/// <summary>
		/// A page request made while the form was hidden with effects on, together with
		/// pendingPush; SetVisibleCore replays it once the form is shown.
		/// </summary>
		private App.Collections.Control3 pendingPage;

		private bool pendingPush;

		/// <summary>
		/// Set when ShowPage clears the page; the next ShowPage then treats push as false, so
		/// nothing stale is stacked.
		/// </summary>
		private bool resetNavigation;

		/// <summary>
		/// True once CloseWithResult has closed the form. It ends WaitForPageResult's loop and
		/// keeps OnClosing and OnClosed from closing the form a second time. Showing any page sets
		/// it back to false.
		/// </summary>
		private bool isClosed;

		/// <summary>
		/// The result that OnPageResult delivers to the innermost WaitForPageResult loop.
		/// </summary>
		private LimitEvents.ActivationChoice pageResult;

		/// <summary>
		/// Cleared by every ShowPage and set by SetHeader, so the header stays only if the new page
		/// asks for it while it loads or initializes.
		/// </summary>
		private bool headerRequested;

		private bool supportPanelBuilt;

		private System.Windows.Forms.Timer supportTimer;

		/// <summary>
		/// While true, as it is for a read-only page, leaving the support panel does not start the
		/// collapse timer.
		/// </summary>
		private bool supportPinned;

		/// <summary>
		/// Themes saved by pushing navigations; a navigation that does not push restores the last
		/// one saved.
		/// </summary>
		private readonly Stack themeStack = new Stack();

		private SuperFormTheme theme = new SuperFormTheme(SuperFormTheme.DefaultBaseColor);

		/// <summary>
		/// Pages that have had OnSessionLoaded; each is loaded only once, and all of them are
		/// disposed with the form.
		/// </summary>
		private readonly ArrayList loadedPages = new ArrayList();

		/// <summary>
		/// Pages the user can return to, newest on top; CloseWithResult pops them.
		/// </summary>
		private readonly Stack pageStack = new Stack();

		/// <summary>
		/// Pages with a WaitForPageResult loop still running; each loop lasts until its own entry
		/// is popped by OnPageResult.
		/// </summary>
		private readonly Stack waitStack = new Stack();

		/// <summary>
		/// How much of the control panel, measured from its right edge, items already take;
		/// AddControlPanelItem grows it leftward and ResetControlPanel sets it back to 8.
		/// </summary>
		private int controlPanelOffset = 8;

		private readonly List<Image> ownedImages = new List<Image>();

		[EditorBrowsable(EditorBrowsableState.Never)]
		public SuperForm(LicenseAttributes.LicenseContext session)
		{
			licenseSession = session;
			AutoScaleMode = AutoScaleMode.Dpi;
			// The font is set before InitializeComponent, and the inherited font is kept when
			// neither family is installed.
			Font = CreateFirstAvailableFont(9f, FontStyle.Regular, new string[2] { "Segoe UI", "Tahoma" }) ?? Font;
			InitializeComponent();
			AutoScaleMode = AutoScaleMode.Dpi;
			BackColor = SuperFormTheme.DefaultBaseColor;
			Icon = IconLibrary.GetFormIcon();
			transitionOverlay = new TransitionOverlay();
			// The overlay is sized to the client panel, anchored on all sides and hidden until a
			// transition starts.
			transitionOverlay.SetBounds(0, 0, _clientPanel.Width, _clientPanel.Height);
			transitionOverlay.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			transitionOverlay.Visible = false;
			transitionOverlay.AddCompletedHandler(new EventHandler(OnTransitionCompleted));
			Controls.Add(transitionOverlay);
			startPage = new StartPage();
			startPage.HostForm = this;
			currentPage = startPage;
			_hostPanel.Controls.Add(startPage);
			// When the session or its method_21() result is null, the caption is cleared.
			if (session != null && session.method_21() != null)
			{
				Text = session.method_21().Product;
			}
			else
			{
				Text = null;
			}
			theme.AddChangedHandler(new ChangeEventHandler(OnThemeChanged));
			_helpIcon.Image = IconLibrary.GetHelpIcon();
			// The support panel is built once, from the session's phone, email and website.
			BuildSupportPanel();
		}

		/// <summary>
		/// Debounces theme edits: each change pushes the 100 ms one-shot timer back, so a burst of
		/// edits gives a single ApplyTheme after the last one. The callback runs on a thread-pool
		/// thread, and ApplyTheme handles that by invoking itself on the form's thread.
		/// </summary>
		private void OnThemeChanged(object sender, App.Exceptions.CollectionChangeArgs e)
		{
			if (themeTimer == null)
			{
				themeTimer = new System.Threading.Timer(new TimerCallback(OnThemeTimer), null, Timeout.Infinite, Timeout.Infinite);
			}
			themeTimer.Change(100, Timeout.Infinite);
		}

		private void OnThemeTimer(object state)
		{
			ApplyTheme();
		}

		/// <summary>
		/// A call from another thread is posted to the form's thread, and a second dispose returns
		/// early. Pages, lazily made fonts and owned images are disposed here, then the handle is
		/// destroyed.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (InvokeRequired)
			{
				if (IsDisposed)
				{
					return;
				}
				BeginInvoke(new DisposeInvoker(Dispose), disposing);
				return;
			}
			if (IsDisposed)
			{
				return;
			}
			if (!disposing)
			{
				base.Dispose(disposing);
			}
			foreach (object page in loadedPages)
			{
				((IDisposable)page).Dispose();
			}
			if (largeFont != null)
			{
				largeFont.Dispose();
			}
			if (boldLargeFont != null)
			{
				boldLargeFont.Dispose();
			}
			if (lightTitleFont != null)
			{
				lightTitleFont.Dispose();
			}
			if (extraLargeFont != null)
			{
				extraLargeFont.Dispose();
			}
			if (codeFont != null)
			{
				codeFont.Dispose();
			}
			if (boldFont != null)
			{
				boldFont.Dispose();
			}
			foreach (Image image in ownedImages)
			{
				image.Dispose();
			}
			// base.DestroyHandle is called directly because the override below only resets
			// activated.
			base.DestroyHandle();
			base.Dispose(disposing);
		}

		/// <summary>
		/// Builds the fixed layout at 96 dpi. The client panel holds the header (hidden at first),
		/// the host panel that pages fill, and the footer, whose control panel holds the logo and
		/// the help icon. The support panel is anchored bottom-left above the footer.
		/// </summary>
		private void InitializeComponent()
		{
			_logoImage = new LogoPictureBox();
			_clientPanel = new BufferedPanel();
			_supportPanel = new GradientPanel();
			_supportLabelGradient = new GradientPanel();
			_supportLabel = new ShadowLabel();
			_hostPanel = new BufferedPanel();
			_headerPanel = new GradientPanel();
			_subTitleLabel = new ShadowLabel();
			_headerPanelSplitter = new GradientPanel();
			_titleLabel = new ShadowLabel();
			_bottomPanel = new GradientPanel();
			_controlPanel = new GradientPanel();
			_helpIcon = new SkinnedButton();
			((ISupportInitialize)_logoImage).BeginInit();
			_clientPanel.SuspendLayout();
			_supportPanel.SuspendLayout();
			_supportLabelGradient.SuspendLayout();
			_headerPanel.SuspendLayout();
			_bottomPanel.SuspendLayout();
			_controlPanel.SuspendLayout();
			SuspendLayout();
			_logoImage.BackColor = Color.Transparent;
			_logoImage.Location = new Point(3, 3);
			_logoImage.Name = "_logoImage";
			_logoImage.Size = new Size(134, 27);
			_logoImage.TabIndex = 1;
			_logoImage.TabStop = false;
			_logoImage.Click += _logoImage_Click;
			_logoImage.SizeMode = PictureBoxSizeMode.Zoom;
			_clientPanel.BackgroundImageLayout = ImageLayout.None;
			_clientPanel.Controls.Add(_supportPanel);
			_clientPanel.Controls.Add(_hostPanel);
			_clientPanel.Controls.Add(_headerPanel);
			_clientPanel.Controls.Add(_bottomPanel);
			_clientPanel.Dock = DockStyle.Fill;
			_clientPanel.Location = new Point(0, 0);
			_clientPanel.Name = "_clientPanel";
			_clientPanel.Size = new Size(684, 463);
			_clientPanel.TabIndex = 0;
			_supportPanel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			_supportPanel.SetFadeColor(Color.FromArgb(183, 213, 251));
			_supportPanel.BackgroundImageLayout = ImageLayout.None;
			_supportPanel.Controls.Add(_supportLabelGradient);
			_supportPanel.SetGradientAngle(135f);
			_supportPanel.Location = new Point(0, 401);
			_supportPanel.Name = "_supportPanel";
			_supportPanel.Size = new Size(170, 19);
			_supportPanel.TabIndex = 5;
			_supportLabelGradient.SetFadeColor(SuperFormTheme.DefaultBaseColor);
			_supportLabelGradient.BackgroundImageLayout = ImageLayout.None;
			_supportLabelGradient.Controls.Add(_supportLabel);
			_supportLabelGradient.SetGradientStart(new Point(140, 0));
			_supportLabelGradient.SetGradientEnd(new Point(25, 0));
			_supportLabelGradient.Location = new Point(0, 1);
			_supportLabelGradient.Name = "_supportLabelGradient";
			_supportLabelGradient.Size = new Size(170, 20);
			_supportLabelGradient.TabIndex = 1;
			_supportLabel.ForeColor = Color.White;
			_supportLabel.Location = new Point(7, 1);
			_supportLabel.Name = "_supportLabel";
			_supportLabel.Size = new Size(90, 15);
			_supportLabel.TabIndex = 1;
			_supportLabel.Text = "#UI_SupportInfo";
			_supportLabel.SetThemeFont(ThemeFont.Bold);
			_hostPanel.BackgroundImageLayout = ImageLayout.None;
			_hostPanel.Dock = DockStyle.Fill;
			_hostPanel.Location = new Point(0, 59);
			_hostPanel.Name = "_hostPanel";
			_hostPanel.Size = new Size(684, 362);
			_hostPanel.TabIndex = 0;
			_headerPanel.BackColor = Color.FromArgb(1, 53, 103);
			_headerPanel.SetFadeColor(Color.FromArgb(1, 36, 71));
			_headerPanel.BackgroundImageLayout = ImageLayout.None;
			_headerPanel.Controls.Add(_subTitleLabel);
			_headerPanel.Controls.Add(_headerPanelSplitter);
			_headerPanel.Controls.Add(_titleLabel);
			_headerPanel.Dock = DockStyle.Top;
			_headerPanel.SetGradientAngle(90f);
			_headerPanel.SetGradientStart(new Point(0, 10));
			_headerPanel.SetGradientStyle(GradientStyle.Reflected);
			_headerPanel.Location = new Point(0, 0);
			_headerPanel.Name = "_headerPanel";
			_headerPanel.Size = new Size(684, 59);
			_headerPanel.TabIndex = 1;
			_headerPanel.Visible = false;
			_subTitleLabel.ForeColor = Color.White;
			_subTitleLabel.Location = new Point(18, 29);
			_subTitleLabel.Name = "_subTitleLabel";
			_subTitleLabel.Size = new Size(660, 23);
			_subTitleLabel.TabIndex = 1;
			_headerPanelSplitter.BackColor = Color.FromArgb(64, 105, 174);
			_headerPanelSplitter.SetFadeColor(Color.FromArgb(183, 213, 251));
			_headerPanelSplitter.BackgroundImageLayout = ImageLayout.None;
			_headerPanelSplitter.Dock = DockStyle.Bottom;
			_headerPanelSplitter.SetGradientStyle(GradientStyle.Reflected);
			_headerPanelSplitter.Location = new Point(0, 57);
			_headerPanelSplitter.Name = "_headerPanelSplitter";
			_headerPanelSplitter.Size = new Size(684, 2);
			_headerPanelSplitter.TabIndex = 0;
			_titleLabel.ForeColor = Color.White;
			_titleLabel.Location = new Point(9, 8);
			_titleLabel.Name = "_titleLabel";
			_titleLabel.Size = new Size(669, 30);
			_titleLabel.TabIndex = 0;
			_titleLabel.SetThemeFont(ThemeFont.Header);
			_bottomPanel.BackColor = Color.White;
			_bottomPanel.SetFadeColor(Color.FromArgb(204, 204, 220));
			_bottomPanel.BackgroundImageLayout = ImageLayout.None;
			_bottomPanel.Controls.Add(_controlPanel);
			_bottomPanel.Dock = DockStyle.Bottom;
			_bottomPanel.SetGradientAngle(90f);
			_bottomPanel.Location = new Point(0, 421);
			_bottomPanel.Name = "_bottomPanel";
			_bottomPanel.Size = new Size(684, 42);
			_bottomPanel.TabIndex = 0;
			_controlPanel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			_controlPanel.BackColor = Color.FromArgb(204, 204, 220);
			_controlPanel.SetFadeColor(Color.White);
			_controlPanel.BackgroundImageLayout = ImageLayout.None;
			_controlPanel.Controls.Add(_helpIcon);
			_controlPanel.SetGradientAngle(-90f);
			_controlPanel.Location = new Point(0, 5);
			_controlPanel.Name = "_controlPanel";
			_controlPanel.Size = new Size(684, 32);
			_controlPanel.TabIndex = 0;
			_helpIcon.SetFramed(false);
			_helpIcon.FlatStyle = FlatStyle.Flat;
			_helpIcon.Location = new Point(6, 4);
			_helpIcon.Name = "_helpIcon";
			_helpIcon.SetShowFocusCues(false);
			_helpIcon.Size = new Size(24, 24);
			_helpIcon.TabIndex = 0;
			_helpIcon.UseVisualStyleBackColor = true;
			_helpIcon.Visible = false;
			_helpIcon.Click += _helpIcon_Click;
			AutoScaleDimensions = new SizeF(96f, 96f);
			AutoScaleMode = AutoScaleMode.Dpi;
			AutoSize = true;
			ClientSize = new Size(684, 463);
			Controls.Add(_clientPanel);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			KeyPreview = true;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "SuperForm";
			StartPosition = FormStartPosition.CenterScreen;
			KeyDown += SuperForm_KeyDown;
			KeyUp += SuperForm_KeyUp;
			((ISupportInitialize)_logoImage).EndInit();
			_clientPanel.ResumeLayout(false);
			_supportPanel.ResumeLayout(false);
			_supportLabelGradient.ResumeLayout(false);
			_headerPanel.ResumeLayout(false);
			_bottomPanel.ResumeLayout(false);
			_controlPanel.ResumeLayout(false);
			ResumeLayout(false);
		}

		public LicenseAttributes.LicenseContext LicenseSession
		{
			get
			{
				return licenseSession;
			}
		}

		/// <summary>
		/// A null value becomes a fresh default theme. Only a different instance is swapped in: the
		/// change handler moves to the new theme, and the theme is applied at once rather than
		/// through the timer.
		/// </summary>
		public SuperFormTheme Theme
		{
			get
			{
				return theme;
			}
			set
			{
				if (value == null)
				{
					value = new SuperFormTheme(SuperFormTheme.DefaultBaseColor);
				}
				if (!ReferenceEquals(theme, value))
				{
					theme.RemoveChangedHandler(new ChangeEventHandler(OnThemeChanged));
					theme = value;
					theme.AddChangedHandler(new ChangeEventHandler(OnThemeChanged));
					ApplyTheme();
				}
			}
		}

		/// <summary>
		/// This font and the ones below are made on first use from the form's Font at that moment
		/// and kept until Dispose; later changes to Font do not remake them.
		/// </summary>
		public Font LargeFont
		{
			get
			{
				if (largeFont == null)
				{
					largeFont = new Font(Font.FontFamily, Font.Size + 3f, Font.Style);
				}
				return largeFont;
			}
		}

		public Font ExtraLargeFont
		{
			get
			{
				if (extraLargeFont == null)
				{
					extraLargeFont = new Font(Font.FontFamily, Font.Size + 4f, Font.Style);
				}
				return extraLargeFont;
			}
		}

		public Font CodeFont
		{
			get
			{
				if (codeFont == null)
				{
					codeFont = CreateFirstAvailableFont(16f, FontStyle.Regular, new string[3] { "Consolas", "Lucida Console", "Courier New" }) ?? new Font(FontFamily.GenericMonospace, 16f, FontStyle.Regular);
				}
				return codeFont;
			}
		}

		/// <summary>
		/// GDI+ substitutes a fallback family for a missing one, so a font counts as found only
		/// when its Name matches the requested family, ignoring case; each mismatched trial font is
		/// disposed. For example, on a system with Courier New but neither Consolas nor Lucida
		/// Console, CodeFont gets Courier New at 16 pt. Returns null when no name matches.
		/// </summary>
		internal static Font CreateFirstAvailableFont(float size, FontStyle style, string[] familyNames)
		{
			foreach (string familyName in familyNames)
			{
				Font font = new Font(familyName, size, style);
				if (string.Compare(font.Name, familyName, StringComparison.OrdinalIgnoreCase) == 0)
				{
					return font;
				}
				font.Dispose();
			}
			return null;
		}

		public Font LightTitleFont
		{
			get
			{
				if (lightTitleFont == null)
				{
					// The last candidate is the form's own family, but the result can still be
					// null if even that name does not match.
					lightTitleFont = CreateFirstAvailableFont(Font.Size + 6f, FontStyle.Bold, new string[4] { "Segoe UI Light", "Segoe UI", "Tahoma", Font.Name });
				}
				return lightTitleFont;
			}
		}

		public Font BoldLargeFont
		{
			get
			{
				if (boldLargeFont == null)
				{
					boldLargeFont = new Font(Font.FontFamily, Font.Size + 2f, Font.Style | FontStyle.Bold);
				}
				return boldLargeFont;
			}
		}

		public Font BoldFont
		{
			get
			{
				if (boldFont == null)
				{
					boldFont = new Font(Font, Font.Style | FontStyle.Bold);
				}
				return boldFont;
			}
		}

		public DropShadow Shadow
		{
			get
			{
				if (shadow == null)
				{
					DropShadow dropShadow = new DropShadow();
					dropShadow.SetOpacity(19);
					dropShadow.SetBlur(2);
					dropShadow.SetDistance(2);
					shadow = dropShadow;
				}
				return shadow;
			}
		}

		/// <summary>
		/// Adds the 131072 class style bit only on Windows XP or on Vista and later.
		/// </summary>
		protected override CreateParams CreateParams
		{
			[SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
			get
			{
				CreateParams createParams = base.CreateParams;
				if (PlatformDetector.GetCurrent().GetKind() == PlatformKind.WindowsXP || PlatformDetector.GetCurrent().GetKind() == PlatformKind.WindowsVistaOrLater)
				{
					createParams.ClassStyle |= 131072;
				}
				return createParams;
			}
		}

		internal LimitEvents.ActivationChoice LastResult
		{
			get
			{
				return lastResult;
			}
		}

		public App.Collections.Control3 CurrentPage
		{
			get
			{
				return currentPage;
			}
		}

		/// <summary>
		/// Only clears activated, so the next activation calls Activate once more.
		/// </summary>
		protected override void DestroyHandle()
		{
			activated = false;
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
		}

		protected override void OnLayout(LayoutEventArgs levent)
		{
			base.OnLayout(levent);
		}

		/// <summary>
		/// On the first activation after the handle is made, Activate is called again; every
		/// activation then lets the current page run OnBeforeShow.
		/// </summary>
		protected override void OnActivated(EventArgs e)
		{
			base.OnActivated(e);
			if (!activated)
			{
				activated = true;
				Activate();
			}
			if (currentPage != null)
			{
				currentPage.OnBeforeShow();
			}
		}

		/// <summary>
		/// A page with AutoClose false, such as a splash page still counting down, cancels the
		/// close. Otherwise, unless CloseWithResult has already closed the form, the stack is
		/// emptied, so CloseWithResult closes outright and leaves lastResult as const_6.
		/// </summary>
		protected override void OnClosing(CancelEventArgs e)
		{
			base.OnClosing(e);
			if (currentPage != null && !currentPage.AutoClose)
			{
				e.Cancel = true;
			}
			else if (!isClosed)
			{
				pageStack.Clear();
				CloseWithResult(LimitEvents.ActivationChoice.DontShowAgain | LimitEvents.ActivationChoice.const_6);
			}
		}

		protected override void SetVisibleCore(bool value)
		{
			// With effects, hiding sets control state through reflection and skips the base call,
			// save in a remote session or on Mono, where the base call hides the form. If that
			// throws, the error is shown and base hiding runs instead.
			if (licenseSession.method_21().UseFormEffects && (value || !Toolbox.FormEffectsUnsupported()))
			{
				if (!value)
				{
					try
					{
						typeof(Control).GetMethod("SetState", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, new object[2] { 2, false });
						return;
					}
					catch (Exception ex)
					{
						MessageBoxEx.ShowExceptionOnly(ex);
					}
				}
				else
				{
					// When a page is pending, the form is made visible first so ShowPage does not
					// defer the request again; StartPosition then becomes Manual for later shows.
					Activate();
					if (pendingPage != null)
					{
						base.SetVisibleCore(value);
						ShowPage(pendingPage, pendingPush);
						StartPosition = FormStartPosition.Manual;
						return;
					}
				}
			}
			base.SetVisibleCore(value);
		}

		/// <summary>
		/// When the form closed some other way, the stack is emptied and const_6 is recorded.
		/// ShowPage(null) then clears the page, or only the pending request if the form is hidden
		/// with effects on.
		/// </summary>
		protected override void OnClosed(EventArgs e)
		{
			base.OnClosed(e);
			if (!isClosed)
			{
				pageStack.Clear();
				lastResult = LimitEvents.ActivationChoice.const_6;
			}
			ShowPage(null, false);
		}

		/// <summary>
		/// The Tag holds the company URL that ApplyTheme sets; without one, a click does nothing.
		/// </summary>
		private void _logoImage_Click(object sender, EventArgs e)
		{
			if (_logoImage.Tag is Uri uri)
			{
				LimitEvents.ClipboardHelper.OpenAddress(uri.ToString(), true);
			}
		}

		/// <summary>
		/// Navigates to page, or clears the current page when page is null. With effects on and the
		/// form hidden, it only records the request. Otherwise it runs on the form's thread: it
		/// captures the old client area, moves focus off the panels being replaced, stacks the old
		/// page if push is set, saves or restores the theme, loads the page once, lets it add its
		/// controls, then themes and localizes it. Finally it swaps the page into the host panel,
		/// fading from the old capture to a new one when effects are on.
		/// </summary>
		internal void ShowPage(App.Collections.Control3 page, bool push)
		{
			// A null session counts as effects on here.
			if (!Visible && (licenseSession == null || licenseSession.method_21().UseFormEffects))
			{
				pendingPage = page;
				pendingPush = push;
				return;
			}
			pendingPage = null;
			using (Toolbox.WithThreadPriority(ThreadPriority.Highest))
			{
				Thread.CurrentThread.Priority = ThreadPriority.Highest;
				Bitmap before = null;
				if (InvokeRequired)
				{
					Invoke(new NavigateInvoker(ShowPage), page, push);
					return;
				}
				// After a clear, the next navigation never pushes.
				if (resetNavigation)
				{
					push = false;
					resetNavigation = false;
				}
				bool flag = licenseSession.method_21().UseFormEffects && !Toolbox.FormEffectsUnsupported();
				if (flag)
				{
					before = CaptureClient();
				}
				// Focus leaves the control panel before its controls are rebuilt, and leaves the
				// host panel before the old page is removed.
				if (_controlPanel.ContainsFocus)
				{
					SelectNextControl(_controlPanel, true, true, true, true);
				}
				// The StartPage is never stacked, so going back never returns to the blank page.
				if (push && _hostPanel.Controls.Count > 0 && !(_hostPanel.Controls[0] is StartPage))
				{
					pageStack.Push(_hostPanel.Controls[0]);
				}
				if (_hostPanel.ContainsFocus)
				{
					SelectNextControl(_hostPanel, true, true, true, true);
				}
				headerRequested = false;
				if (flag && before != null)
				{
					// The overlay first shows the old capture alone, covering the rebuild
					// underneath.
					transitionOverlay.ShowTransition(before, null, 0);
				}
				// A push saves the current theme and resets it for the new page. Once two or more
				// themes are saved, the oldest (the stack's bottom) becomes current. A navigation
				// that does not push restores the theme saved last.
				if (push)
				{
					themeStack.Push(theme);
					theme.Reset();
					if (themeStack.Count > 1)
					{
						object[] array = themeStack.ToArray();
						Theme = array[array.Length - 1] as SuperFormTheme;
					}
				}
				else if (themeStack.Count > 0)
				{
					SuperFormTheme superFormTheme = themeStack.Pop() as SuperFormTheme;
					if (!ReferenceEquals(superFormTheme, theme))
					{
						Theme = superFormTheme;
					}
				}
				// Cleared so the new page's InitializePanel can set its own accept and cancel
				// buttons.
				AcceptButton = null;
				CancelButton = null;
				if (page != null)
				{
					currentPage = page;
					ResetControlPanel();
					page.HostForm = this;
					// OnSessionLoaded runs only the first time a page is shown, while
					// InitializePanel runs on every show, so it must cope with being called
					// repeatedly.
					if (!loadedPages.Contains(page))
					{
						loadedPages.Add(page);
						page.OnSessionLoaded(LicenseSession);
					}
					page.Dock = DockStyle.Fill;
					page.InitializePanel();
					// Footer buttons get no DialogResult, so pressing one does not close the modal
					// form by itself.
					foreach (Control item in _controlPanel.Controls)
					{
						if (item is Button button)
						{
							button.DialogResult = DialogResult.None;
						}
					}
					ApplyTheme();
					Localization.Localizer.LocalizeControl(page, true);
					// Read-only pages keep the support panel expanded and pinned; other pages
					// start with it collapsed.
					SetSupportPinned(page.IsReadOnly);
					if (!page.IsReadOnly)
					{
						CollapseSupportPanel();
					}
				}
				// The header shows only when some title text is set and a SetHeader call came
				// during this navigation.
				if (_titleLabel.Text.Length == 0 && _subTitleLabel.Text.Length == 0)
				{
					_headerPanel.Visible = false;
				}
				else
				{
					_headerPanel.Visible = headerRequested;
				}
				if (page != null)
				{
					// With effects on, OnVisibleChanged(true) and clearing isRunning wait until
					// OnTransitionCompleted, after the fade; without effects they happen at once.
					if (flag && before != null)
					{
						_hostPanel.Controls.Clear();
						_hostPanel.Controls.Add(page);
						page.OnVisibleChanged(false);
						transitionOverlay.ShowTransition(before, CaptureClient(), 65);
					}
					else
					{
						_hostPanel.Controls.Clear();
						_hostPanel.Controls.Add(page);
						page.OnVisibleChanged(false);
						page.OnVisibleChanged(true);
						page.isRunning = false;
					}
					isClosed = false;
				}
				else
				{
					resetNavigation = true;
					currentPage = null;
				}
			}
		}

		private void OnTransitionCompleted(object sender, EventArgs e)
		{
			if (currentPage != null)
			{
				currentPage.OnVisibleChanged(true);
				currentPage.isRunning = false;
			}
		}

		/// <summary>
		/// When the support panel is visible, it is captured on its own and drawn over the client
		/// capture at its location. Returns null when the client capture fails.
		/// </summary>
		private Bitmap CaptureClient()
		{
			using (Toolbox.WithThreadPriority(ThreadPriority.Highest))
			{
				Bitmap bitmap = Toolbox.CaptureControl(_clientPanel);
				if (bitmap == null)
				{
					return null;
				}
				if (_supportPanel.Visible)
				{
					using Bitmap bitmap2 = Toolbox.CaptureControl(_supportPanel);
					using Graphics graphics = Graphics.FromImage(bitmap);
					graphics.DrawImage(bitmap2, _supportPanel.Location);
				}
				return bitmap;
			}
		}

		/// <summary>
		/// Blocks the caller while pumping messages. The top stacked page gets OnPageResult as its
		/// pending callback and is pushed onto waitStack. The loop then polls every 10 ms until
		/// that entry is popped or the form is disposed or closed. With no stacked page, lastResult
		/// is returned at once.
		/// </summary>
		internal LimitEvents.ActivationChoice WaitForPageResult()
		{
			if (pageStack.Count > 0)
			{
				App.Collections.Control3 control = pageStack.Peek() as App.Collections.Control3;
				control.PendingCallback = OnPageResult;
				waitStack.Push(control);
				// Each nested wait watches its own depth: with one wait already running, count is
				// 2, and this loop ends when OnPageResult brings the stack back to 1.
				int count = waitStack.Count;
				while (waitStack.Count == count && !IsDisposed && !isClosed)
				{
					Application.DoEvents();
					Thread.Sleep(10);
				}
				return pageResult;
			}
			return lastResult;
		}

		/// <summary>
		/// Reached through PendingCallback from CloseWithResult; pops the innermost wait and stores
		/// the result that wait returns.
		/// </summary>
		private void OnPageResult(LimitEvents.ActivationChoice result)
		{
			waitStack.Pop();
			pageResult = result;
		}

		internal void CloseWithResult(LimitEvents.ActivationChoice result)
		{
			// From another thread, a disposed form is only marked closed; otherwise the call is
			// re-invoked on the form's thread.
			if (InvokeRequired)
			{
				if (IsDisposed)
				{
					isClosed = true;
					DialogResult = DialogResult.OK;
				}
				else
				{
					Invoke(new CloseInvoker(CloseWithResult), result);
				}
				return;
			}
			// The DontShowAgain bit is stripped from the result and kept apart. When set, it stops
			// the popped page from being shown again.
			bool flag = (result & LimitEvents.ActivationChoice.DontShowAgain) != 0;
			result &= ~LimitEvents.ActivationChoice.DontShowAgain;
			lastResult = result;
			// Pops the page that was waiting, if any, and passes the result to its callback.
			if (pageStack.Count > 0)
			{
				App.Collections.Control3 control = pageStack.Pop() as App.Collections.Control3;
				if (control.PendingCallback != null)
				{
					ActivationCallback callback = control.PendingCallback;
					control.PendingCallback = null;
					object obj = null;
					if (pageStack.Count > 0)
					{
						obj = pageStack.Peek();
					}
					callback(result);
					// If, after the callback, the stack is not empty and its top differs from the
					// entry that was under the popped page, that top entry is replaced by the
					// popped page and nothing is reshown here.
					if ((obj != null || pageStack.Count > 0) && pageStack.Count > 0 && pageStack.Peek() != obj)
					{
						pageStack.Pop();
						pageStack.Push(control);
						return;
					}
				}
				// const_5 closes the form. Any other result reshows the popped page, unless
				// DontShowAgain was set or the page has CloseAfterCallback and the result is
				// const_1.
				if (result == LimitEvents.ActivationChoice.const_5)
				{
					ShowPage(null, false);
					isClosed = true;
					DialogResult = DialogResult.OK;
				}
				else
				{
					if (control.CloseAfterCallback)
					{
						flag |= result == LimitEvents.ActivationChoice.const_1;
					}
					if (!flag)
					{
						ShowPage(control, false);
					}
				}
			}
			else
			{
				// With nothing stacked, the form closes with DialogResult OK, which ends
				// ShowDialog.
				ShowPage(null, false);
				isClosed = true;
				DialogResult = DialogResult.OK;
			}
		}

		/// <summary>
		/// Adds items right to left: each control is placed left of the ones before it,
		/// controlPanelOffset from the right edge. The offset then grows by the control's width
		/// plus the spacing scaled by DPI, where -1 means 8. For example, a 75-wide button at
		/// offset 8 in a 684-wide panel gets Left 601, and at a 1.25 scale the offset becomes 8 +
		/// 10 + 75 = 93.
		/// </summary>
		internal void AddControlPanelItem(Control control, int spacing)
		{
			(control as ShadowLabel)?.GetShadow().SetEnabled(false);
			_controlPanel.Controls.Add(control);
			control.Left = _controlPanel.Right - controlPanelOffset - control.Width;
			if (spacing == -1)
			{
				spacing = 8;
			}
			spacing = (int)Math.Round(spacing * DpiScale.Factor.Width, 0);
			controlPanelOffset += spacing + control.Width;
			// A control left at Top 0 is centred vertically.
			if (control.Top == 0)
			{
				control.Top = (_controlPanel.Height - control.Height) / 2;
			}
			if (control.TabStop)
			{
				control.BringToFront();
				control.TabIndex = 0;
			}
			control.Anchor = AnchorStyles.Top | AnchorStyles.Right;
		}

		/// <summary>
		/// Empties the footer back to the logo, plus the help icon when method_8() is true, places
		/// the logo to match, and resets the offset so pages add their buttons afresh.
		/// </summary>
		internal void ResetControlPanel()
		{
			_controlPanel.Controls.Clear();
			_controlPanel.Controls.Add(_logoImage);
			_helpIcon.Visible = licenseSession.method_8();
			if (licenseSession.method_8())
			{
				_controlPanel.Controls.Add(_helpIcon);
				_logoImage.Left = _helpIcon.Right + 8 + _logoImage.Top;
			}
			else
			{
				_logoImage.Left = _logoImage.Top;
			}
			controlPanelOffset = 8;
		}

		/// <summary>
		/// Right edge of the leftmost footer content: the logo if it is shown with an image, else
		/// the help icon if visible, else 6.
		/// </summary>
		internal int ContentLeft
		{
			get
			{
				if (_logoImage.Visible && _logoImage.Image != null)
				{
					return _logoImage.Right;
				}
				if (!_helpIcon.Visible)
				{
					return 6;
				}
				return _helpIcon.Right;
			}
		}

		/// <summary>
		/// A null title hides the header. When the header's visibility would change on a visible,
		/// settled page (no fade running and the page not running), it changes through
		/// SetControlsVisible so that it fades; otherwise it is set directly. A subtitle shrinks
		/// the title to 18 scaled pixels to make room for it; without one, the title takes 30.
		/// </summary>
		internal void SetHeader(string title, string subTitle)
		{
			headerRequested = true;
			if (Visible && _headerPanel.Visible != (title != null) && !transitionOverlay.IsFading() && currentPage != null && !currentPage.IsRunning)
			{
				SetControlsVisible(TriBool.FromBool(title != null), new Control[3] { _headerPanel, _titleLabel, _subTitleLabel });
			}
			else
			{
				_headerPanel.Visible = title != null;
			}
			_titleLabel.Text = Localization.Localizer.smethod_0(title);
			_subTitleLabel.Text = Localization.Localizer.smethod_0(subTitle);
			if (subTitle != null)
			{
				_titleLabel.Height = (int)(18f * DpiScale.Factor.Height);
				_subTitleLabel.Visible = true;
			}
			else
			{
				_subTitleLabel.Visible = false;
				_titleLabel.Height = (int)(30f * DpiScale.Factor.Height);
			}
		}

		internal DialogResult ShowChildDialog(Form form)
		{
			Guard.smethod_1(form, "form");
			// A ProxyForm is scaled only once, tracked by Scaled. Other forms are scaled on every
			// call.
			if (!(form is ProxyForm proxyForm))
			{
				form.Scale(DpiScale.Factor);
			}
			else if (!proxyForm.Scaled)
			{
				proxyForm.Scale(DpiScale.Factor);
				proxyForm.Scaled = true;
			}
			// With effects on, the client area is captured and a blurred backdrop is queued with
			// BeginInvoke, so it runs once the dialog's message loop pumps. After the dialog
			// returns, the overlay briefly shows the unblurred capture and is then hidden.
			if (licenseSession.method_21().UseFormEffects && !Toolbox.FormEffectsUnsupported())
			{
				if (InvokeRequired && !form.IsHandleCreated)
				{
					return (DialogResult)Invoke(new ShowDialogInvoker(ShowChildDialog), form);
				}
				using (Bitmap bitmap = CaptureClient())
				{
					BeginInvoke(new MethodInvoker(ApplyBlurredBackdrop));
					DialogResult result;
					if (form.InvokeRequired)
					{
						result = (DialogResult)form.Invoke(new ShowDialogFunc(form.ShowDialog));
					}
					else
					{
						// The owner is passed only when the call is already on the form's thread.
						result = form.ShowDialog(InvokeRequired ? null : this);
					}
					transitionOverlay.ShowTransition(bitmap, null, 0);
					if (transitionOverlay.InvokeRequired)
					{
						transitionOverlay.Invoke(new MethodInvoker(transitionOverlay.Update));
						transitionOverlay.Invoke(new MethodInvoker(transitionOverlay.Hide));
					}
					else
					{
						transitionOverlay.Update();
						transitionOverlay.Hide();
					}
					return result;
				}
			}
			if (form.InvokeRequired)
			{
				return (DialogResult)form.Invoke(new ShowDialogFunc(form.ShowDialog));
			}
			if (InvokeRequired)
			{
				if (!form.IsHandleCreated)
				{
					return (DialogResult)Invoke(new ShowDialogInvoker(ShowChildDialog), form);
				}
				return form.ShowDialog(this);
			}
			return form.ShowDialog(this);
		}

		/// <summary>
		/// TriBool Default toggles each control; any other value sets every control to that value.
		/// With effects on, the overlay covers the change and then fades to the new look over 100.
		/// </summary>
		internal void SetControlsVisible(TriBool visibility, Control[] controls)
		{
			if (InvokeRequired)
			{
				Invoke(new SetVisibilityInvoker(SetControlsVisible), visibility, controls);
				return;
			}
			bool useEffects = licenseSession.method_21().UseFormEffects && !Toolbox.FormEffectsUnsupported();
			Bitmap before = null;
			if (useEffects)
			{
				before = CaptureClient();
				if (before != null)
				{
					transitionOverlay.ShowTransition(before, null, 0);
				}
			}
			if (TriBool.AreEqual(visibility, TriBool.Create(TriBoolValue.Default)))
			{
				foreach (Control control in controls)
				{
					control.Visible = !control.Visible;
				}
			}
			else
			{
				bool flag = visibility.ToBool(true);
				foreach (Control control in controls)
				{
					control.Visible = flag;
				}
			}
			if (useEffects)
			{
				transitionOverlay.ShowTransition(before, CaptureClient(), 100);
			}
		}

		/// <summary>
		/// Sleeps 10 ms and pumps pending messages before capturing. It then blurs the capture with
		/// a filter of 6, darkens it with the theme's BaseDarkDark at alpha 64, and fades the
		/// overlay to the result.
		/// </summary>
		internal void ApplyBlurredBackdrop()
		{
			if (!licenseSession.method_21().UseFormEffects)
			{
				return;
			}
			Thread.Sleep(10);
			Application.DoEvents();
			using (Toolbox.WithThreadPriority(ThreadPriority.Highest))
			{
				Bitmap bitmap = CaptureClient();
				if (bitmap == null)
				{
					return;
				}
				Bitmap bitmap2 = ImageEffects.Blur(bitmap, ImageEffects.CreateBlurFilter(6f));
				using (Graphics graphics = Graphics.FromImage(bitmap2))
				{
					using SolidBrush brush = new SolidBrush(Color.FromArgb(64, Theme.Colors["BaseDarkDark"]));
					graphics.FillRectangle(brush, 0, 0, bitmap2.Width, bitmap2.Height);
				}
				transitionOverlay.ShowTransition(bitmap, bitmap2, 50, true);
			}
		}

		/// <summary>
		/// Adds a phone label, an email link and a website link, each only if the session provides
		/// it, growing the panel downward; a phone number under 20 characters uses the large font
		/// and 8 extra spacing. The full bounds are saved in Tag for expanding. The panel is then
		/// collapsed to its header strip, and hover handlers and a 100 ms collapse timer are set
		/// up. With none of the three, the panel is hidden.
		/// </summary>
		private void BuildSupportPanel()
		{
			if (supportPanelBuilt)
			{
				return;
			}
			supportPanelBuilt = true;
			if (InvokeRequired)
			{
				Invoke(new MethodInvoker(BuildSupportPanel));
				return;
			}
			bool flag = false;
			_supportPanel.Height += 8;
			if (licenseSession.method_21().Phone != null)
			{
				ShadowLabel shadowLabel = new ShadowLabel();
				shadowLabel.Text = licenseSession.method_21().Phone;
				if (shadowLabel.Text.Length < 20)
				{
					shadowLabel.Font = LargeFont;
					AddSupportItem(shadowLabel, null, 8);
				}
				else
				{
					AddSupportItem(shadowLabel, null, 0);
				}
				flag = true;
			}
			if (licenseSession.method_21().Email != null)
			{
				ShadowLabel shadowLabel2 = new ShadowLabel();
				shadowLabel2.Text = Localization.Localizer.smethod_0("UI_EmailSupport");
				shadowLabel2.SetLinkUrl($"mailto:{licenseSession.method_21().Email}");
				AddSupportItem(shadowLabel2, licenseSession.method_21().Email, 0);
				flag = true;
			}
			if (licenseSession.method_21().Website != null)
			{
				ShadowLabel shadowLabel3 = new ShadowLabel();
				string text = licenseSession.method_21().Website;
				shadowLabel3.Text = Localization.Localizer.smethod_0("UI_VisitSupportWebsite");
				shadowLabel3.SetLinkUrl(text);
				if (text.StartsWith("http://"))
				{
					text = text.Substring(7);
				}
				AddSupportItem(shadowLabel3, text, 0);
				flag = true;
			}
			if (flag)
			{
				Localization.Localizer.LocalizeControl(_supportPanel, true);
				_supportPanel.Top = _bottomPanel.Top - _supportPanel.Height;
				_supportPanel.Tag = _supportPanel.Bounds;
				CollapseSupportPanel();
				_supportPanel.MouseEnter += _supportLabelGradient_MouseEnter;
				_supportLabel.MouseEnter += _supportLabelGradient_MouseEnter;
				_supportLabelGradient.MouseEnter += _supportLabelGradient_MouseEnter;
				_supportPanel.MouseLeave += _supportLabelGradient_MouseLeave;
				_supportLabel.MouseLeave += _supportLabelGradient_MouseLeave;
				_supportLabelGradient.MouseLeave += _supportLabelGradient_MouseLeave;
				supportTimer = new System.Windows.Forms.Timer();
				supportTimer.Interval = 100;
				supportTimer.Tick += SupportTimer_Tick;
			}
			else
			{
				_supportPanel.Visible = false;
			}
		}

		internal void SetSupportPinned(bool pinned)
		{
			supportPinned = pinned;
			if (pinned)
			{
				ExpandSupportPanel();
			}
		}

		/// <summary>
		/// Places the control at the panel's current height, scales its height by DPI, then grows
		/// the panel by that height plus the scaled spacing. A detail string becomes a small 7.5 pt
		/// label near the new bottom, and the panel grows to 10 scaled pixels below it. Every piece
		/// forwards hover events, so moving over any of them keeps the panel open.
		/// </summary>
		private void AddSupportItem(Control control, string detail, int spacing)
		{
			control.BackColor = Color.Transparent;
			control.Left = 8;
			control.Top = _supportPanel.Height;
			control.Width = _supportPanel.Width - 16;
			control.Height = (int)(control.Height * DpiScale.Factor.Height);
			_supportPanel.Height += control.Height + (int)(spacing * DpiScale.Factor.Height);
			_supportPanel.Controls.Add(control);
			control.MouseEnter += _supportLabelGradient_MouseEnter;
			control.MouseLeave += _supportLabelGradient_MouseLeave;
			if (control is ShadowLabel shadowLabel)
			{
				shadowLabel.AddClickHandler(new EventHandler(OnSupportLinkClicked));
				shadowLabel.GetShadow().SetOpacity(32);
			}
			if (detail != null)
			{
				Label label2 = new Label();
				label2.Text = detail;
				label2.Font = new Font(Font.FontFamily, 7.5f, FontStyle.Regular);
				label2.Left = 16;
				label2.Top = (int)(_supportPanel.Height - Font.Size * DpiScale.Factor.Height + 3f);
				label2.Width = _supportPanel.Width - 24;
				label2.BackColor = Color.Transparent;
				label2.ForeColor = Color.White;
				_supportPanel.Height = label2.Bottom + (int)(10f * DpiScale.Factor.Height);
				_supportPanel.Controls.Add(label2);
				label2.BringToFront();
				label2.MouseEnter += _supportLabelGradient_MouseEnter;
				label2.MouseLeave += _supportLabelGradient_MouseLeave;
			}
		}

		/// <summary>
		/// Shrinks to the header strip plus one pixel, sitting right on top of the footer.
		/// </summary>
		private void CollapseSupportPanel()
		{
			_supportPanel.SetBounds(0, _bottomPanel.Top - _supportLabelGradient.Height - 1, _supportPanel.Width, _supportLabelGradient.Height + 1);
		}

		/// <summary>
		/// Restores the saved height above the footer and stops the collapse timer; before
		/// BuildSupportPanel saves the bounds in Tag, it does nothing.
		/// </summary>
		private void ExpandSupportPanel()
		{
			if (_supportPanel.Tag != null)
			{
				Rectangle rectangle = (Rectangle)_supportPanel.Tag;
				_supportPanel.SetBounds(rectangle.X, _bottomPanel.Top - rectangle.Height, rectangle.Width, rectangle.Height);
				supportTimer.Stop();
				supportTimer.Interval = 100;
			}
		}

		private void _supportLabelGradient_MouseEnter(object sender, EventArgs e)
		{
			ExpandSupportPanel();
			supportTimer.Stop();
		}

		/// <summary>
		/// Leaving starts the 100 ms timer whose tick collapses the panel; entering any part again
		/// stops it.
		/// </summary>
		private void _supportLabelGradient_MouseLeave(object sender, EventArgs e)
		{
			if (!supportPinned)
			{
				supportTimer.Start();
			}
		}

		private void SupportTimer_Tick(object sender, EventArgs e)
		{
			CollapseSupportPanel();
		}

		private void OnSupportLinkClicked(object sender, EventArgs e)
		{
			LimitEvents.ClipboardHelper.OpenAddress(((ShadowLabel)sender).GetLinkUrl(), true);
		}

		/// <summary>
		/// Applies the theme to every part of the frame on the form's thread. Text shadows are off
		/// only when UseTextDropShadows is "false", and they use TextShadowColor, or black when
		/// that is empty. Footer labels take their own first color name, else the footer text
		/// color, or the footer link color when they carry a link. Skinned buttons get the button
		/// skin. The method ends by raising the current page's Refreshed event.
		/// </summary>
		private void ApplyTheme()
		{
			if (InvokeRequired)
			{
				Invoke(new MethodInvoker(ApplyTheme));
				return;
			}
			bool flag = true;
			if (theme.Settings["UseTextDropShadows"] == "false")
			{
				flag = false;
			}
			Color color = theme.Colors["TextShadowColor"];
			if (color == Color.Empty)
			{
				color = Color.Black;
			}
			Icon = theme.GetFormIcon();
			_headerPanel.BackColor = theme.Colors["Header", "BaseDark"];
			_headerPanel.SetFadeColor(theme.Colors["HeaderFade", "BaseDarkDark"]);
			_supportLabel.Font = BoldFont;
			_supportLabel.GetShadow().SetEnabled(flag);
			_supportLabel.GetShadow().SetColor(color);
			_titleLabel.Font = BoldLargeFont;
			_titleLabel.GetShadow().SetEnabled(flag);
			_titleLabel.GetShadow().SetColor(color);
			_supportLabelGradient.BackColor = theme.Colors["SupportLabel", "Base"];
			_supportLabelGradient.SetFadeColor(theme.Colors["SupportLabelFade", "BaseDark"]);
			_supportPanel.BackColor = theme.Colors["SupportPanel", "Base"];
			_supportPanel.SetFadeColor(theme.Colors["SupportPanelFade", "BaseLightLight"]);
			_headerPanelSplitter.SetFadeColor(theme.Colors["HeaderSplitter", "BaseHighHighHigh"]);
			_headerPanelSplitter.BackColor = theme.Colors["HeaderSplitterFade", "Header", "BaseDark"];
			_titleLabel.ForeColor = theme.Colors["TitleText", "HeaderText", "Text"];
			_subTitleLabel.ForeColor = theme.Colors["SubTitleText", "TitleText", "HeaderText", "Text"];
			_subTitleLabel.GetShadow().SetEnabled(flag);
			_subTitleLabel.GetShadow().SetColor(color);
			_supportLabel.ForeColor = theme.Colors["SupportTitleText", "HeaderText", "Text"];
			Color color2 = theme.Colors["SupportLabelText", "Text"];
			foreach (Control control in _supportPanel.Controls)
			{
				if (control is Label && control != _supportLabel)
				{
					control.ForeColor = color2;
					if (control is ShadowLabel shadowLabel)
					{
						shadowLabel.GetShadow().SetEnabled(flag);
						shadowLabel.GetShadow().SetColor(color);
					}
				}
			}
			BackColor = theme.Colors["Panel", "Base"];
			foreach (Control control2 in _controlPanel.Controls)
			{
				if (control2 is SkinnedButton skinnedButton)
				{
					skinnedButton.SetSkin(theme.ButtonSkin);
				}
				if (!(control2 is Label))
				{
					continue;
				}
				ThemeLabel themeLabel = control2 as ThemeLabel;
				if (themeLabel?.GetFirstColorName() != null)
				{
					control2.ForeColor = theme.Colors["@", themeLabel.GetFirstColorName()];
				}
				else if (themeLabel == null || themeLabel.GetLinkUrl() == null)
				{
					control2.ForeColor = theme.Colors["FooterText", "Text"];
				}
				else
				{
					control2.ForeColor = theme.Colors["FooterLinkText", "FooterText", "Text"];
				}
				if (control2 is ShadowLabel shadowLabel2)
				{
					shadowLabel2.GetShadow().SetEnabled(flag);
					shadowLabel2.GetShadow().SetColor(color);
				}
			}
			_supportPanel.BackgroundImage = SelectImage(theme.Images["Support"], _supportPanel.BackgroundImage);
			_supportLabelGradient.BackgroundImage = SelectImage(theme.Images["SupportHeader"], _supportLabelGradient.BackgroundImage);
			// A header image replaces the splitter line.
			Bitmap header = theme.Images["Header"];
			if (header != null)
			{
				_headerPanelSplitter.Visible = false;
				_headerPanel.BackgroundImage = SelectImage(header, _headerPanel.BackgroundImage);
			}
			else
			{
				_headerPanelSplitter.Visible = true;
			}
			// A footer image makes the control panel transparent over the stretched image; without
			// one, both footer panels take the theme's footer colors.
			Bitmap footer = theme.Images["Footer"];
			if (footer != null)
			{
				_controlPanel.BackColor = Color.Transparent;
				_controlPanel.SetFadeColor(Color.Empty);
				_bottomPanel.BackgroundImageLayout = ImageLayout.Stretch;
			}
			else
			{
				_bottomPanel.BackColor = theme.Colors["Footer"];
				_bottomPanel.SetFadeColor(theme.Colors["FooterFade"]);
				_controlPanel.BackColor = _bottomPanel.BackColor;
				_controlPanel.SetFadeColor(_bottomPanel.GetFadeColor());
			}
			_bottomPanel.BackgroundImage = SelectImage(footer, _bottomPanel.BackgroundImage);
			_logoImage.Image = SelectImage(theme.Images["FooterLogo"], _logoImage.Image);
			if (_logoImage.Image != null)
			{
				_logoImage.Visible = true;
				if (theme.Settings["companyurl"] != null)
				{
					_logoImage.Tag = Toolbox.ResolveUrl(theme.Settings["companyurl"], licenseSession);
				}
				else
				{
					_logoImage.Tag = null;
				}
				// For example, a 200×40 logo in the 32-high control panel at 96 dpi gets height
				// 27, margin 2 and width 134, placed 2 pixels after the help icon's right edge
				// plus 8, or at 2 when the icon is hidden.
				int height = Math.Min(27, _logoImage.Image.Height);
				int margin = (_controlPanel.Height - height) / 2;
				_logoImage.SetBounds((_helpIcon.Visible ? (_helpIcon.Right + 8) : 0) + margin, margin, Math.Min(134, _logoImage.Image.Width), height);
			}
			else
			{
				_logoImage.Visible = false;
			}
			_logoImage.Cursor = (_logoImage.Tag == null) ? Cursors.Default : Cursors.Hand;
			if (currentPage != null)
			{
				currentPage.RaiseRefreshed(EventArgs.Empty);
			}
		}

		internal Image SelectImage(Image image, Image current)
		{
			return image;
		}

		/// <summary>
		/// KeyPreview sends keys here from any child control. The current page sees each key first,
		/// and if it handles the key nothing else runs. Ctrl+F7 shows a ProxyForm as a child
		/// dialog, and F8 copies support text to the clipboard; an exception from either is shown
		/// in a message box.
		/// </summary>
		private void SuperForm_KeyDown(object sender, KeyEventArgs e)
		{
			if (currentPage != null)
			{
				currentPage.OnHotKeyPressed(sender, e);
			}
			if (e.Handled)
			{
				return;
			}
			switch (e.KeyData)
			{
			case Keys.F7 | Keys.Control:
				e.Handled = true;
				try
				{
					using ProxyForm proxyForm = new ProxyForm(null, "#UI_ProxyNotice");
					ShowChildDialog(proxyForm);
				}
				catch (Exception ex)
				{
					MessageBoxEx.ShowExceptionOnly(ex);
				}
				break;
			case Keys.F8:
				e.Handled = true;
				try
				{
					LimitEvents.ClipboardHelper.CopyToClipboard(DataFormats.Text, Toolbox.GetSupportText("", licenseSession.method_22(), licenseSession));
				}
				catch (Exception ex2)
				{
					MessageBoxEx.ShowExceptionOnly(ex2);
				}
				break;
			}
		}

		private void SuperForm_KeyUp(object sender, KeyEventArgs e)
		{
		}

		/// <summary>
		/// Raises a help request through EventBroker with the current page as its subject.
		/// </summary>
		private void _helpIcon_Click(object sender, EventArgs e)
		{
			if (currentPage != null)
			{
				EventBroker.OnHelpRequested(new LimitEvents.LimitEventArgs(currentPage));
			}
		}

		/// <summary>
		/// These delegates let methods re-invoke themselves on the form's thread.
		/// </summary>
		private delegate void DisposeInvoker(bool disposing);

		private delegate void NavigateInvoker(App.Collections.Control3 page, bool push);

		private delegate void CloseInvoker(LimitEvents.ActivationChoice result);

		private delegate DialogResult ShowDialogInvoker(Form form);

		private delegate DialogResult ShowDialogFunc();

		private delegate void SetVisibilityInvoker(TriBool visibility, Control[] controls);
	}
}
