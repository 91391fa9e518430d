using System;
using System.Text;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A box for a serial number or code typed to a mask: each 'C' of the mask takes one character
	/// of the code's alphabet, every other character of the mask is written in as it stands, and
	/// what does not fit is refused as it is typed. Without a mask it takes any text.
	/// </summary>
	internal class LicenseCodeTextBox : TextBox
	{
		private string mask;
		private string characters = SerialInfo.Characters;

		/// <summary>
		/// The mask, or null for free text.
		/// </summary>
		public void method_5(string mask)
		{
			this.mask = mask;
			MaxLength = mask == null ? 32767 : mask.Length;
		}

		/// <summary>
		/// The characters the code is written in; null for those of serial numbers.
		/// </summary>
		public void method_23(string characters)
		{
			this.characters = characters ?? SerialInfo.Characters;
		}

		/// <summary>
		/// Letters are taken in upper case.
		/// </summary>
		public void method_7(bool upperCase)
		{
			CharacterCasing = upperCase ? CharacterCasing.Upper : CharacterCasing.Normal;
		}

		/// <summary>
		/// Set, the text is fitted to the mask; text that does not fit it throws
		/// ArgumentOutOfRangeException.
		/// </summary>
		public override string Text
		{
			get { return base.Text; }
			set { base.Text = Conform(value); }
		}

		/// <summary>
		/// text fitted to the mask: the mask's own characters put in where they belong, a space or
		/// separator typed where a code character belongs dropped. A character outside the code, or more than
		/// the mask takes, throws ArgumentOutOfRangeException.
		/// </summary>
		private string Conform(string text)
		{
			if (this.mask == null || string.IsNullOrEmpty(text)) return text;
			StringBuilder code = new StringBuilder();
			int slot = 0;
			foreach (char typed in text)
			{
				char c = CharacterCasing == CharacterCasing.Upper ? char.ToUpperInvariant(typed) : typed;
				if (slot < this.mask.Length && this.mask[slot] != 'C' && c == this.mask[slot])
				{
					code.Append(this.mask[slot++]);
					continue;
				}
				if (this.characters.IndexOf(c) < 0 && (c == ' ' || this.mask.IndexOf(c) >= 0)) continue;
				while (slot < this.mask.Length && this.mask[slot] != 'C') code.Append(this.mask[slot++]);
				if (slot == this.mask.Length || this.characters.IndexOf(c) < 0) throw new ArgumentOutOfRangeException("value", text, "The text does not fit the mask " + this.mask + ".");
				code.Append(c);
				slot++;
			}
			return code.ToString();
		}

		/// <summary>
		/// A typed character goes in at the caret with the text after it fitted again; one that does
		/// not fit is refused.
		/// </summary>
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			if (e.Handled || this.mask == null || char.IsControl(e.KeyChar)) return;
			e.Handled = true;
			string before = base.Text.Substring(0, SelectionStart) + e.KeyChar;
			try
			{
				string typed = Conform(before);
				base.Text = Conform(before + base.Text.Substring(SelectionStart + SelectionLength));
				SelectionStart = typed.Length;
			}
			catch (ArgumentOutOfRangeException)
			{
			}
		}
	}
}
