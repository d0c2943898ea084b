using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.SharpUI.Toolbars
{
	/// <summary>
	/// The customize dialog's box that asks for the name of a new toolbar, or a new name for a
	/// toolbar. OK is enabled while the name is not empty.
	/// </summary>
	internal class NewToolbar : Form
	{
		private Label nameLabel;
		private TextBox nameBox;
		private Button okButton;
		private Button cancelButton;

		internal NewToolbar()
		{
			this.nameLabel = new Label();
			this.nameBox = new TextBox();
			this.okButton = new Button();
			this.cancelButton = new Button();
			this.SuspendLayout();

			this.nameLabel.Text = Localization.ResourceStrings.GetStringOrDefault("ToolbarName", "Toolbar name:");
			this.nameLabel.Location = new Point(8, 8);
			this.nameLabel.Size = new Size(240, 16);

			this.nameBox.Location = new Point(8, 28);
			this.nameBox.Size = new Size(240, 20);
			this.nameBox.TextChanged += new System.EventHandler(this.OnNameChanged);

			this.okButton.Text = Localization.ResourceStrings.GetStringOrDefault("OK", "OK");
			this.okButton.DialogResult = DialogResult.OK;
			this.okButton.Location = new Point(92, 58);
			this.okButton.Enabled = false;

			this.cancelButton.Text = Localization.ResourceStrings.GetStringOrDefault("Cancel", "Cancel");
			this.cancelButton.DialogResult = DialogResult.Cancel;
			this.cancelButton.Location = new Point(173, 58);

			this.AcceptButton = this.okButton;
			this.CancelButton = this.cancelButton;
			this.ClientSize = new Size(256, 90);
			this.Controls.AddRange(new Control[] { this.nameLabel, this.nameBox, this.okButton, this.cancelButton });
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.ResumeLayout(false);
		}

		/// <summary>
		/// The name shown when the dialog opens, and the one typed when it closes.
		/// </summary>
		internal string ToolbarName
		{
			get { return nameBox.Text; }
			set { nameBox.Text = value; }
		}

		private void OnNameChanged(object sender, System.EventArgs e)
		{
			okButton.Enabled = nameBox.Text.Trim().Length > 0;
		}
	}
}
