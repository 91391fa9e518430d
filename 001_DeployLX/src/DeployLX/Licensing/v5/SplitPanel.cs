/*
 * Builds a licensing page with a left side column and a body that fills the remaining width. The
 * side column holds a gradient, a brand image, either a small icon or a larger logo, and a 1-pixel
 * splitter on its right edge. Images assigned before the window handle exists are parked in
 * pending fields and replayed through the same setters once the handle is created. ApplyTheme
 * recolors the side column, replaces the splitter with a theme side image when one exists, and
 * picks an icon from the comma-separated icon name unless the caller set an image.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using App.Collections;

namespace DeployLX.Licensing.v5
{
	internal class SplitPanel : Control3
	{
		/// <summary>
		/// Paints the parent's background image instead of its own, so the body looks continuous
		/// with the rest of the control.
		/// </summary>
		private sealed class TranslatedBodyPanel : BufferedPanel
		{
			protected override void OnPaint(PaintEventArgs e)
			{
				Control3 control = this.Parent as Control3;
				if (control != null)
				{
					GraphicsState gstate = e.Graphics.Save();
					// Shifts drawing by the panel's own offset so the parent's image lines up with
					// what the parent draws around it.
					e.Graphics.TranslateTransform(-this.Left, -this.Top);
					control.PaintBackgroundImage(e);
					e.Graphics.Restore(gstate);
					return;
				}
				base.OnPaint(e);
			}
		}

		protected GradientPanel SidePanel;

		protected BufferedPanel BodyPanel;

		private PictureBox _icon;

		private BufferedPictureBox _logo;

		private GradientPanel _sideSplitter;

		private Image _pendingIcon;

		private Image _pendingLogo;

		private bool _usingThemeIcon;

		private string _iconName = "DefaultIcon";

		protected SplitPanel(Limit limit) : base(limit)
		{
			base.DockPadding.All = 0;
			this.InitializeComponent();
			this.SidePanel.BackgroundImageLayout = ImageLayout.None;
			this.BodyPanel.BackgroundImageLayout = ImageLayout.None;
			this.SidePanel.SetShowBrand(true);
			this.SidePanel.Paint += new PaintEventHandler(this.SidePanel_Paint);
		}


		private void SidePanel_Paint(object sender, PaintEventArgs e)
		{
			if (this.DesignMode)
			{
				// In the designer only, fills a black strip 21 pixels tall across the bottom of
				// the 170-pixel-wide side column.
				e.Graphics.FillRectangle(Brushes.Black, new Rectangle(0, this.Height - 21, 170, 21));
			}
		}

		/// <summary>
		/// Designer-only constructor; at run time it always throws, so derived classes must pass a
		/// Limit.
		/// </summary>
		private SplitPanel() : this(null)
		{
			if (LicenseManager.UsageMode != LicenseUsageMode.Designtime)
			{
				throw new NotSupportedException("You must implement a constructor that takes a single limit as an argument.");
			}
		}

		private void InitializeComponent()
		{
			this.SidePanel = new GradientPanel();
			this._logo = new BufferedPictureBox();
			this._icon = new PictureBox();
			this._sideSplitter = new GradientPanel();
			this.BodyPanel = new TranslatedBodyPanel();
			this.SidePanel.SuspendLayout();
			base.SuspendLayout();
			this.SidePanel.SetFadeColor(Color.FromArgb(91, 151, 226));
			this.SidePanel.Controls.Add(this._logo);
			this.SidePanel.Controls.Add(this._icon);
			this.SidePanel.Controls.Add(this._sideSplitter);
			this.SidePanel.Dock = DockStyle.Left;
			this.SidePanel.SetGradientStart(new Point(0, 30));
			this.SidePanel.SetGradientEnd(new Point(200, 75));
			this.SidePanel.SetGradientStyle(GradientStyle.Radial);
			this.SidePanel.SetBrand(null);
			this.SidePanel.SetBrandPosition(new Point(15, 45));
			this.SidePanel.Location = new Point(8, 8);
			this.SidePanel.Name = "SidePanel";
			this.SidePanel.Size = new Size(170, 405);
			this.SidePanel.TabIndex = 1;
			this._logo.BackColor = Color.Transparent;
			this._logo.Location = new Point(20, 20);
			this._logo.Name = "_logo";
			this._logo.SetSmooth(false);
			this._logo.Size = new Size(130, 115);
			this._logo.SizeMode = PictureBoxSizeMode.Zoom;
			this._logo.TabIndex = 3;
			this._logo.TabStop = false;
			this._logo.Visible = false;
			this._icon.BackColor = Color.Transparent;
			this._icon.Location = new Point(92, 30);
			this._icon.Name = "_icon";
			this._icon.Size = new Size(48, 48);
			this._icon.SizeMode = PictureBoxSizeMode.Zoom;
			this._icon.TabIndex = 1;
			this._icon.TabStop = false;
			this._icon.Visible = false;
			this._sideSplitter.SetFadeColor(Color.FromArgb(233, 253, 255));
			this._sideSplitter.Dock = DockStyle.Right;
			this._sideSplitter.SetGradientAngle(90f);
			this._sideSplitter.SetGradientStart(new Point(0, 25));
			this._sideSplitter.SetGradientEnd(new Point(100, 75));
			this._sideSplitter.SetGradientStyle(GradientStyle.Reflected);
			this._sideSplitter.SetBrand(null);
			this._sideSplitter.SetBrandPosition(new Point(0, 0));
			this._sideSplitter.Location = new Point(169, 0);
			this._sideSplitter.Name = "_sideSplitter";
			this._sideSplitter.Size = new Size(1, 405);
			this._sideSplitter.TabIndex = 0;
			this.BodyPanel.Dock = DockStyle.Fill;
			this.BodyPanel.Location = new Point(178, 8);
			this.BodyPanel.Name = "BodyPanel";
			this.BodyPanel.Size = new Size(498, 405);
			this.BodyPanel.TabIndex = 0;
			base.Controls.Add(this.BodyPanel);
			base.Controls.Add(this.SidePanel);
			base.Name = "SplitPanel";
			base.Size = new Size(684, 421);
			this.SidePanel.ResumeLayout(false);
			base.ResumeLayout(false);
		}

		public Image Icon
		{
			get
			{
				// Before the handle exists this returns the parked image, which may differ from
				// what is displayed.
				if (!base.IsHandleCreated)
				{
					return this._pendingIcon;
				}
				return this._icon.Image;
			}
			set
			{
				if (base.IsHandleCreated)
				{
					this._icon.Image = this.HostForm.SelectImage(value, this._icon.Image);
					// A non-null icon replaces the logo: the logo is hidden and its image cleared,
					// and the icon shows only while no logo is visible.
					if (value != null)
					{
						this._logo.Visible = false;
						this._logo.Image = this.HostForm.SelectImage(null, this._logo.Image);
					}
					this._icon.Visible = (!this._logo.Visible && this._icon.Image != null);
				}
				else
				{
					this._pendingIcon = value;
				}
				// Any explicit assignment here, including one made by ApplyTheme, clears the theme
				// flag; ApplyTheme sets the flag again after its own assignment.
				this._usingThemeIcon = false;
			}
		}

		public Image Logo
		{
			set
			{
				if (base.IsHandleCreated)
				{
					this._logo.Image = this.HostForm.SelectImage(value, this._logo.Image);
					this._logo.Visible = (value != null);
					this._icon.Visible = (!this._logo.Visible && this._icon.Image != null);
				}
				else
				{
					this._pendingLogo = value;
				}
				this._usingThemeIcon = false;
			}
		}

		public string IconName
		{
			set
			{
				this._iconName = value;
			}
		}

		protected override void OnHandleCreated(EventArgs e)
		{
			base.OnHandleCreated(e);
			// Compares references and replays each pending image through its setter, which now
			// takes the handle-created branch.
			if (this._pendingIcon != this._icon.Image)
			{
				this.Icon = this._pendingIcon;
			}
			if (this._pendingLogo != this._logo.Image)
			{
				this.Logo = this._pendingLogo;
			}
			this._icon.Visible = (!this._logo.Visible && this._pendingIcon != null);
		}

		protected internal override void ApplyTheme()
		{
			base.ApplyTheme();
			this.SidePanel.BackColor = this.HostForm.Theme.Colors["SidePanel", "Panel", "Base"];
			this.SidePanel.SetFadeColor(this.HostForm.Theme.Colors["SideFade", "BaseHighHigh"]);
			this._sideSplitter.SetFadeColor(this.HostForm.Theme.Colors["SideSplitter", "BaseHighlight"]);
			this._sideSplitter.BackColor = this.HostForm.Theme.Colors["SideSplitterFade", "SidePanel", "Panel", "Base"];
			Bitmap bitmap = this.HostForm.Theme.Images["Side"];
			if (bitmap == null)
			{
				this._sideSplitter.Visible = true;
				this.SidePanel.BackgroundImage = null;
			}
			else
			{
				this._sideSplitter.Visible = false;
				this.SidePanel.BackgroundImage = this.HostForm.SelectImage(bitmap, this.SidePanel.BackgroundImage);
			}
			this.SidePanel.SetBrand(this.HostForm.SelectImage(this.HostForm.Theme.Images["SideBrand"], this.SidePanel.GetBrand()));
			// Only replaces images that the theme chose earlier, or fills in when no image was set
			// or parked at all.
			if (this._usingThemeIcon || (this._logo.Image == null && this._icon.Image == null && this._pendingLogo == null && this._pendingIcon == null))
			{
				if (this._iconName != null)
				{
					string[] array = this._iconName.Split(new char[]
					{
						','
					});
					// The first name and the full list of names are both passed to the theme image
					// lookup.
					Image image = this.HostForm.Theme.Images[array[0], array];
					if (image != null)
					{
						// A 32x32 image becomes the icon; a 64x48 image is treated as a logo,
						// because its width exceeds 48.
						if (image.Width <= 48 && image.Height <= 48)
						{
							this.Icon = image;
						}
						else
						{
							this.Logo = image;
						}
					}
					else
					{
						// Without a theme image, each name maps to a library icon, and any
						// unrecognized name maps to the default icon. The loop stops at the first
						// name that leaves Icon non-null.
						foreach (string name in array)
						{
							if (name == "DefaultInfoIcon")
							{
								this.Icon = IconLibrary.GetInfoIcon();
							}
							else if (name == "DefaultWarningIcon")
							{
								this.Icon = IconLibrary.GetWarningIcon();
							}
							else
							{
								this.Icon = IconLibrary.GetDefaultIcon();
							}
							if (this.Icon != null)
							{
								break;
							}
						}
					}
				}
				else
				{
					this.Icon = IconLibrary.GetDefaultIcon();
				}
				this._usingThemeIcon = true;
			}
		}
	}
}
