using System;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A box for a code typed to a mask: each 'C' of the mask takes one character of the code's
	/// set (upper-cased unless told not to; typed characters outside it are dropped), and the mask's other characters
	/// are put in by themselves. Empty and without focus it shows its prompt (the mask, unless one is
	/// given) in the prompt colour. Text set to a code that does not fit the mask throws
	/// ArgumentOutOfRangeException.
	/// </summary>
	internal class LicenseCodeTextBox : TextBox
	{
		private string mask = "";
		private string characters = SerialInfo.Characters;
		private string prompt;
		private Color promptColor = SystemColors.GrayText;
		private Color textColor;
		private bool prompting;
		private bool formatting;
		private bool upperCase = true;

		public void SetMask(string mask)
		{
			HidePrompt();
			this.mask = mask ?? "";
			MaxLength = this.mask.Length == 0 ? 32767 : this.mask.Length;
			ShowPrompt();
		}

		public void SetCharacters(string characters) { this.characters = characters ?? SerialInfo.Characters; }

		/// <summary>
		/// Whether typed letters are taken in upper case (so by default), for a code set without
		/// lower-case letters.
		/// </summary>
		public void SetUpperCase(bool upperCase) { this.upperCase = upperCase; }

		public void SetPrompt(string prompt)
		{
			HidePrompt();
			this.prompt = prompt;
			ShowPrompt();
		}

		public void SetPromptColor(Color color)
		{
			HidePrompt();
			this.promptColor = color;
			ShowPrompt();
		}

		public override string Text
		{
			get { return this.prompting ? string.Empty : base.Text; }
			set
			{
				string code = Fit(value ?? "", true);
				if (code == null) throw new ArgumentOutOfRangeException("value", value, "The code does not fit the mask.");
				HidePrompt();
				this.formatting = true;
				base.Text = code;
				this.formatting = false;
				ShowPrompt();
			}
		}

		/// <summary>
		/// The text laid into the mask; with strict, null when a character has no place in it.
		/// </summary>
		private string Fit(string text, bool strict)
		{
			string input = this.upperCase ? text.ToUpperInvariant() : text;
			StringBuilder code = new StringBuilder();
			int at = 0;
			for (int i = 0; at < input.Length && (this.mask.Length == 0 || i < this.mask.Length); i++)
			{
				if (this.mask.Length > 0 && this.mask[i] != 'C')
				{
					code.Append(this.mask[i]);
					if (input[at] == this.mask[i]) at++;
					continue;
				}
				while (at < input.Length && this.characters.IndexOf(input[at]) < 0)
				{
					if (strict) return null;
					at++;
				}
				if (at < input.Length) code.Append(input[at++]);
			}
			return strict && at < input.Length ? null : code.ToString();
		}

		protected override void OnTextChanged(EventArgs e)
		{
			if (!this.formatting && !this.prompting)
			{
				this.formatting = true;
				base.Text = Fit(base.Text, false);
				SelectionStart = base.Text.Length;
				this.formatting = false;
			}
			base.OnTextChanged(e);
		}

		protected override void OnGotFocus(EventArgs e)
		{
			HidePrompt();
			base.OnGotFocus(e);
		}

		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus(e);
			ShowPrompt();
		}

		private void ShowPrompt()
		{
			if (this.prompting || Focused || base.Text.Length > 0) return;
			this.prompting = true;
			this.textColor = ForeColor;
			ForeColor = this.promptColor;
			base.Text = this.prompt ?? this.mask;
		}

		private void HidePrompt()
		{
			if (!this.prompting) return;
			this.prompting = false;
			this.formatting = true;
			base.Text = "";
			this.formatting = false;
			ForeColor = this.textColor;
		}
	}
}
