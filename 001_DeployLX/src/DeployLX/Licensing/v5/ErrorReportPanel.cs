/*
 * Builds the body when constructed: a message label and a read-only, unwrapped text box of the
 * records. Once the page is hosted, InitializePanel sets the heading and adds the two buttons. The
 * records are kept so Copy can rebuild their full text later, whatever the box shows.
 */
using System;
using System.Windows.Forms;
using LimitEvents;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// The errors that stopped a task: a message over the records of what went wrong, in full with
	/// detailed, else their messages only. Copy puts the full records on the clipboard; Back
	/// returns to the page that opened it.
	/// </summary>
	internal sealed class ErrorReportPanel : SplitPanel
	{
		private readonly string title;
		private readonly string subTitle;
		private readonly ValidationRecordCollection records;

		public ErrorReportPanel(string title, string subTitle, string message, ValidationRecordCollection records) : this(title, subTitle, message, records, false)
		{
		}

		public ErrorReportPanel(string title, string subTitle, string message, ValidationRecordCollection records, bool detailed) : base(null)
		{
			this.title = title;
			this.subTitle = subTitle;
			this.records = records;
			Icon = IconLibrary.GetErrorIcon();
			ThemeLabel text = new ThemeLabel { Text = message, BackColor = System.Drawing.Color.Transparent };
			text.SetThemeFont(ThemeFont.Medium);
			text.SetBounds(16, 16, 466, 56);
			// Starts as the full text of all records; only the non-detailed view replaces it with
			// one line per record.
			string report = records.ToString();
			if (!detailed)
			{
				string[] summaries = new string[records.Count];
				// Each record's summary is given the first line of that record's text, trimmed, so
				// "Refused\r\n at ..." gives "Refused" with the carriage return dropped.
				for (int i = 0; i < records.Count; i++) summaries[i] = records[i].GetSummary(records[i].ToString().Split('\n')[0].Trim());
				report = string.Join(Environment.NewLine, summaries);
			}
			TextBox box = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Text = report };
			box.SetBounds(16, 80, 466, 300);
			BodyPanel.Controls.Add(text);
			BodyPanel.Controls.Add(box);
		}

		protected internal override void InitializePanel()
		{
			// Without a title, the page uses the default error-report title key.
			ShowMessage(this.title ?? "UI_ErrorReportTitle", this.subTitle);
			Button back = CreateDefaultButton("#UI_Back");
			back.Click += new EventHandler(OnBackClicked);
			CreateButton("#UI_CopyDetails", -1).Click += new EventHandler(OnCopyClicked);
			// Back is the accept button, so Enter returns to the opening page.
			HostForm.AcceptButton = back;
		}

		private void OnBackClicked(object sender, EventArgs e)
		{
			RequestTransition(ActivationChoice.const_2);
		}

		private void OnCopyClicked(object sender, EventArgs e)
		{
			ClipboardHelper.CopyToClipboard(DataFormats.Text, this.records.ToString());
		}
	}
}
