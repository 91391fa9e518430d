using System;
using System.Collections.Generic;
using System.Drawing;
using App.Exceptions;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The look of the licence wizard: named colours, images and settings. The colours start as a
	/// palette drawn from a base colour ("Base", its darker and lighter shades, the texts, the
	/// footer); images and settings start empty. A name is looked up with fallbacks, first to last,
	/// and a name the theme lacks gives Color.Empty, null or null. Listeners hear of every change.
	/// </summary>
	internal sealed class SuperFormTheme
	{
		public static readonly Color DefaultBaseColor = Color.FromArgb(55, 88, 148);

		private readonly Color baseColor;
		private readonly ThemeTable<Color> colors;
		private readonly ThemeTable<Bitmap> images;
		private readonly ThemeTable<string> settings;
		private ChangeEventHandler changed;

		public SuperFormTheme(Color baseColor)
		{
			this.baseColor = baseColor;
			this.colors = new ThemeTable<Color>(this);
			this.images = new ThemeTable<Bitmap>(this);
			this.settings = new ThemeTable<string>(this);
			Reset();
		}

		public ThemeTable<Color> Colors { get { return this.colors; } }

		public ThemeTable<Bitmap> Images { get { return this.images; } }

		public ThemeTable<string> Settings { get { return this.settings; } }

		/// <summary>
		/// The image buttons are drawn with, or null for plain buttons.
		/// </summary>
		public object ButtonSkin { get { return Images["ButtonSkin"]; } }

		public Icon GetFormIcon() { return IconLibrary.GetFormIcon(); }

		public void AddChangedHandler(ChangeEventHandler handler) { this.changed += handler; }

		public void RemoveChangedHandler(ChangeEventHandler handler) { this.changed -= handler; }

		/// <summary>
		/// Back to the palette of the base colour, without images or settings; listeners are not
		/// told, as whoever resets the theme applies it.
		/// </summary>
		public void Reset()
		{
			this.colors.Clear();
			this.images.Clear();
			this.settings.Clear();
			Color[] palette = { this.baseColor, Shade(-0.25f), Shade(-0.5f), Shade(0.25f), Shade(0.5f), Shade(0.6f), Shade(0.75f), Shade(0.85f), Color.White, Color.Black, Color.Black, Color.White, Color.FromArgb(204, 204, 220), Color.FromArgb(64, 64, 64), Shade(-0.25f) };
			string[] names = { "Base", "BaseDark", "BaseDarkDark", "BaseLight", "BaseLightLight", "BaseHighHigh", "BaseHighlight", "BaseHighHighHigh", "Text", "GlassPanelText", "TextShadowColor", "Footer", "FooterFade", "FooterText", "FooterLinkText" };
			for (int i = 0; i < names.Length; i++) this.colors.values[names[i]] = palette[i];
		}

		internal void OnChanged(string name, object value)
		{
			if (this.changed != null) this.changed(this, new CollectionChangeArgs(name, value));
		}

		/// <summary>
		/// The base colour towards white by amount, or towards black by -amount.
		/// </summary>
		private Color Shade(float amount)
		{
			int target = amount < 0 ? 0 : 255;
			float share = Math.Abs(amount);
			return Color.FromArgb((int)(this.baseColor.R + (target - this.baseColor.R) * share), (int)(this.baseColor.G + (target - this.baseColor.G) * share), (int)(this.baseColor.B + (target - this.baseColor.B) * share));
		}
	}

	/// <summary>
	/// One kind of a theme's entries, by name.
	/// </summary>
	internal sealed class ThemeTable<T>
	{
		internal readonly Dictionary<string, T> values = new Dictionary<string, T>();
		private readonly SuperFormTheme owner;

		internal ThemeTable(SuperFormTheme owner)
		{
			this.owner = owner;
		}

		/// <summary>
		/// The entry name, else the first fallback the theme has; the default of T when none.
		/// Setting one tells the theme's listeners.
		/// </summary>
		public T this[string name, params string[] fallbacks]
		{
			get
			{
				T value;
				if (this.values.TryGetValue(name, out value)) return value;
				foreach (string fallback in fallbacks)
				{
					if (this.values.TryGetValue(fallback, out value)) return value;
				}
				return default(T);
			}
			set
			{
				this.values[name] = value;
				this.owner.OnChanged(name, value);
			}
		}

		public ICollection<string> Keys { get { return this.values.Keys; } }

		internal void Clear() { this.values.Clear(); }
	}
}
