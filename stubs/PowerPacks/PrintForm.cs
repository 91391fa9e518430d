// Stand-in for Microsoft.VisualBasic.PowerPacks.Printing.PrintForm of the Visual Basic Power Packs,
// which cannot be had here: prints an image of a form. Print draws the form's client area
// (Control.DrawToBitmap) onto the page, shrunk to the margins if it is larger, and per PrintAction
// shows the print preview, prints, or prints to the file PrintFileName.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace Microsoft.VisualBasic.PowerPacks.Printing
{
    public class PrintForm : Component
    {
        public PrintForm(IContainer container) { container.Add(this); }

        public Form Form { get; set; }
        public string DocumentName { get; set; }
        public PrintAction PrintAction { get; set; }
        public PrinterSettings PrinterSettings { get; set; }
        public string PrintFileName { get; set; }

        public void Print()
        {
            var image = new Bitmap(Form.ClientSize.Width, Form.ClientSize.Height);
            using (var g = Graphics.FromImage(image)) g.Clear(Form.BackColor);
            Draw(Form, image);
            var doc = new PrintDocument { DocumentName = DocumentName };
            if (PrinterSettings != null) doc.PrinterSettings = PrinterSettings;
            doc.PrintPage += (s, e) =>
            {
                var m = e.MarginBounds;
                float k = Math.Min(1f, Math.Min((float)m.Width / image.Width, (float)m.Height / image.Height));
                e.Graphics.DrawImage(image, m.X, m.Y, image.Width * k, image.Height * k);
            };
            if (PrintAction == PrintAction.PrintToPreview)
            {
                using (var preview = new PrintPreviewDialog { Document = doc }) preview.ShowDialog(Form);
                return;
            }
            doc.PrinterSettings.PrintToFile = PrintAction == PrintAction.PrintToFile;
            if (doc.PrinterSettings.PrintToFile) doc.PrinterSettings.PrintFileName = PrintFileName;
            doc.Print();
        }

        // Draws the controls onto the image of the form's client area, each after its parent and
        // the lowest first, since Mono's DrawToBitmap paints a control without its children.
        void Draw(Control parent, Bitmap image)
        {
            for (int i = parent.Controls.Count - 1; i >= 0; i--)
            {
                var c = parent.Controls[i];
                if (!c.Visible) continue;
                c.DrawToBitmap(image, new Rectangle(Form.PointToClient(parent.PointToScreen(c.Location)), c.Size));
                Draw(c, image);
            }
        }
    }
}
