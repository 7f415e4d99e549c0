/*
 * Builds a fixed-size dialog of eight labeled text boxes stacked in rows, with OK and Cancel
 * beneath them. The constructor lays out each row through AddRow, which moves a shared vertical
 * offset down by 30; that final offset then places the buttons and sets the client height. Public
 * fields let outside code fill and read the boxes and relabel the flip and flop labels.
 */
namespace MyTools
{
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// The Add and Edit dialog of an icon; OK and Cancel close it with that result.
	/// </summary>
	public class EditIcon : System.Windows.Forms.Form
	{
		public System.Windows.Forms.TextBox iconname = new TextBox();
		public System.Windows.Forms.TextBox cmdpath = new TextBox();
		public System.Windows.Forms.TextBox toolbar = new TextBox();
		public System.Windows.Forms.TextBox lpath = new TextBox();
		public System.Windows.Forms.TextBox spath = new TextBox();
		public System.Windows.Forms.TextBox tooltip = new TextBox();
		public System.Windows.Forms.TextBox fliptagvalue = new TextBox();
		public System.Windows.Forms.TextBox floptagvalue = new TextBox();
		public System.Windows.Forms.Label FlipValue = new Label();
		public System.Windows.Forms.Label FlopValue = new Label();
		public System.Windows.Forms.Button ok = new Button();
		public System.Windows.Forms.Button cancel = new Button();

		public EditIcon()
		{
			// Starting at 12, eight rows leave y at 252, so the buttons sit at 260 and the client
			// area is 296 high.
			int y = 12;
			AddRow(new Label(), "Icon Name", iconname, ref y);
			AddRow(new Label(), "Command or Filter Path", cmdpath, ref y);
			AddRow(new Label(), "Default Toolbar", toolbar, ref y);
			AddRow(new Label(), "Large Icon (32 x 32) Path", lpath, ref y);
			AddRow(new Label(), "Small Icon (16 x 16) Path", spath, ref y);
			AddRow(new Label(), "Tool Tip", tooltip, ref y);
			AddRow(FlipValue, "Flip Tag Value", fliptagvalue, ref y);
			AddRow(FlopValue, "Flop Tag Value", floptagvalue, ref y);

			ok.Text = "OK";
			ok.DialogResult = DialogResult.OK;
			ok.Location = new Point(300, y + 8);
			cancel.Text = "Cancel";
			cancel.DialogResult = DialogResult.Cancel;
			cancel.Location = new Point(390, y + 8);
			this.Controls.Add(ok);
			this.Controls.Add(cancel);
			// Enter and Escape press OK and Cancel, whose DialogResult closes a modal dialog with
			// that result.
			this.AcceptButton = ok;
			this.CancelButton = cancel;
			this.ClientSize = new Size(480, y + 44);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.StartPosition = FormStartPosition.CenterParent;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
		}

		/// <summary>
		/// The label sits 3 pixels lower to line up with the box text; y is passed by reference so
		/// the next row lands below.
		/// </summary>
		private void AddRow(Label label, string text, TextBox box, ref int y)
		{
			label.Text = text;
			label.Location = new Point(12, y + 3);
			label.Size = new Size(170, 20);
			box.Location = new Point(186, y);
			box.Size = new Size(282, 22);
			this.Controls.Add(label);
			this.Controls.Add(box);
			y += 30;
		}
	}
}
