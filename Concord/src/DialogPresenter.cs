/*
 * Builds three modal Windows Forms dialogs entirely in code and shows them: a picker for license
 * files, a read-only window listing the licence values passed to Record, and a proxy login prompt
 * that returns a NetworkCredential or null. Each dialog is laid out by hand from measured text
 * widths and fixed margins. No state is kept between calls. Record and GetNetworkCredentials run
 * their forms on the calling thread and dispose them before returning. PickFile instead runs its
 * dialog on a separate single-threaded apartment thread and blocks until that thread ends.
 * AlignLabels gives the login prompt's field labels one common width.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Net;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

[EditorBrowsable(EditorBrowsableState.Never)]
[ComVisible(false)]
internal sealed class DialogPresenter : ILicenceAuditLog
{
	#region Constructors
	public DialogPresenter()
	{
	}
	#endregion

	#region Methods
	/// <summary>
	/// Returns the chosen path, or whatever FileName holds if the dialog closes without a choice.
	/// The caller is blocked the whole time the dialog is open.
	/// </summary>
	public string PickFile()
	{
		// This variable is written by the worker thread and read after Join. The Join makes that
		// write visible here before the method returns.
		string selectedPath = null;
		OpenFileDialog ofd = null;
		// Create the dialog
		ofd = new OpenFileDialog();
		
		// Load settings into the dialog
		ofd.CheckFileExists = true;
		ofd.Multiselect = false;
		ofd.Filter = "License files (*.lic)|*.lic|All files (*.*)|*.*";
		ofd.Title = "Choose a license file to check";

		// The dialog runs on its own thread because common file dialogs need a single-threaded
		// apartment, and the calling thread may not be one.
		Thread t = new Thread(delegate()
		{
			ofd.ShowDialog();
			selectedPath = ofd.FileName;
		});

		// This must be set before Start, because a running thread's apartment state cannot be
		// changed.
		t.SetApartmentState(ApartmentState.STA);

		// Start the spawned thread,
		// then suspends the current thread
		// until the spawned thread has run its course
		t.Start();
		t.Join();

		return selectedPath;
	}

	/// <summary>
	/// Shows the given values in a fixed-size modal window and returns only once the user closes
	/// it. Empty nullable edition and count values appear as N/A, and the expiration is shown in
	/// UTC.
	/// </summary>
	public void Record(
		bool isUserAnAdmin,
		string status,
		LicenceResult? edition,
		ServiceResult? numberOfUserOrCores,
		DateTime expiration)
	{
		Form messageForm = new Form();
		messageForm.Text = "Licensing information";
		messageForm.Name = "messageForm";
		messageForm.FormBorderStyle = FormBorderStyle.FixedDialog;

		Label lblStatusCaption = new Label();
		lblStatusCaption.Name = "lblStatusCaption";
		lblStatusCaption.Location = new Point(8, 8);
		lblStatusCaption.AutoSize = true;
		lblStatusCaption.Text = "License status:";
		messageForm.Controls.Add(lblStatusCaption);

		// The form width comes from the caption's rendered width plus 16 pixels, but is never less
		// than 480. For example, a caption measuring 100 pixels gives 116, so the form stays at
		// 480 by 216.
		Graphics statusGraphics = messageForm.CreateGraphics();
		SizeF statusLabelSize = statusGraphics.MeasureString(lblStatusCaption.Text, lblStatusCaption.Font);
		statusGraphics.Dispose();
		messageForm.Size = new Size(((int)statusLabelSize.Width + 16) > 480 ? (int)statusLabelSize.Width + 16 : 480, 216);

		Label lblDetailsCaption = new Label();
		lblDetailsCaption.Name = StringTable.Get(1410799005);
		lblDetailsCaption.Location = new Point(8, lblStatusCaption.Bottom + 8);
		lblDetailsCaption.AutoSize = true;
		lblDetailsCaption.Text = StringTable.Get(1410798988);
		messageForm.Controls.Add(lblDetailsCaption);

		Button OK = new Button();
		OK.Text = "OK";
		OK.Size = new Size(75, 23);
		// OK sits in the bottom-right corner of the client area with an 8-pixel margin, so it must
		// be placed after the form Size has fixed ClientSize.
		OK.Location = new Point((messageForm.ClientSize.Width - OK.Width) - 8, messageForm.ClientSize.Height - OK.Height - 8);
		OK.Name = "OK";
		OK.Click += delegate
		{
			messageForm.Close();
		};
		messageForm.Controls.Add(OK);

		TextBox tbDetails = new TextBox();
		tbDetails.Name = StringTable.Get(1410799017);
		tbDetails.Location = new Point(8, lblDetailsCaption.Bottom);
		// The text box fills the gap between the details caption and OK, leaving 8 pixels above
		// the button. This depends on OK already being positioned.
		tbDetails.Height = OK.Top - lblDetailsCaption.Bottom - 8;
		tbDetails.Width = messageForm.ClientSize.Width - 16;
		tbDetails.ReadOnly = true;
		tbDetails.Multiline = true;
		tbDetails.Font = new Font(StringTable.Get(1410799192), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
		// The format string receives five arguments in this order: admin flag, status, edition,
		// user or core count, expiration.
		tbDetails.Text = string.Format(
			StringTable.Get(1410799174),
			isUserAnAdmin,
			status,
			edition.HasValue ? edition.ToString() : "N/A",
			numberOfUserOrCores.HasValue ? numberOfUserOrCores.ToString() : "N/A",
			expiration.ToUniversalTime());
		messageForm.Controls.Add(tbDetails);

		// ShowDialog blocks until the form closes. The form is disposed explicitly because closing
		// a modal form does not dispose it.
		messageForm.ShowDialog();
		messageForm.Dispose();
	}

	/// <summary>
	/// Gets login information to a proxy server
	/// </summary>
	/// <returns><c>null</c> if the user canceled the request, or the networks credentials otherwise</returns>
	public NetworkCredential GetNetworkCredentials()
	{
		NetworkCredential nc = null;
		TextBox tbUsername = new TextBox();
		tbUsername.Name = "tbUsername";

		TextBox tbPassword = new TextBox();
		tbPassword.Name = "tbPassword";
		tbPassword.UseSystemPasswordChar = true;

		TextBox tbDomain = new TextBox();
		tbDomain.Name = "tbDomain";

		Label lblInstructions = new Label();
		lblInstructions.AutoSize = true;
		lblInstructions.Text = @"This program is attempting to access the Internet. You need to supply the" + Environment.NewLine + "correct login information. Please try again.";
		lblInstructions.Height = tbUsername.Height * 2;
		lblInstructions.TextAlign = ContentAlignment.MiddleLeft;

		Label lblNote = new Label();
		lblNote.AutoSize = true;
		lblNote.Text = StringTable.Get(1410805598);
		lblNote.TextAlign = ContentAlignment.MiddleLeft;

		Label lblUsername = new Label();
		// Field labels have a fixed size so AlignLabels can give all three the same width, which
		// lines up the text boxes that follow them.
		lblUsername.AutoSize = false;
		lblUsername.Text = "Username:";
		lblUsername.Height = tbUsername.Height;
		lblUsername.TextAlign = ContentAlignment.MiddleLeft;

		Label lblPassword = new Label();
		lblPassword.AutoSize = false;
		lblPassword.Text = "Password:";
		lblPassword.Height = tbPassword.Height;
		lblPassword.TextAlign = ContentAlignment.MiddleLeft;

		Label lblDomain = new Label();
		lblDomain.AutoSize = false;
		lblDomain.Text = "Domain:";
		lblDomain.Height = tbDomain.Height;
		lblDomain.TextAlign = ContentAlignment.MiddleLeft;

		Form credForm = new Form();
		// As in Record, the form width is the measured instructions width plus 16 pixels, with a
		// minimum of 320. The height is fixed at 200.
		Graphics instructionsGraphics = credForm.CreateGraphics();
		SizeF instructionsSize = instructionsGraphics.MeasureString(lblInstructions.Text, lblInstructions.Font);
		instructionsGraphics.Dispose();
		credForm.Size = new Size(((int)instructionsSize.Width + 16) > 320 ? (int)instructionsSize.Width + 16 : 320, 200);
		credForm.Text = "Proxy Login";
		credForm.MaximizeBox = false;
		credForm.Name = "credForm";
		credForm.FormBorderStyle = FormBorderStyle.FixedDialog;
		// The labels must be widened before they go into the flow panel, because the panel places
		// each text box right after its label's width.
		AlignLabels(credForm, lblUsername, lblPassword, lblDomain);

		Button OK = new Button();
		OK.Text = "OK";
		OK.Size = new Size(75, 23);
		OK.Location = new Point((credForm.ClientSize.Width - OK.Width) - 8, credForm.ClientSize.Height - OK.Height - 8);
		OK.Name = "OK";
		OK.Click += delegate
		{
			// Setting DialogResult before Close lets the check after ShowDialog tell OK apart from
			// Cancel or the close box.
			credForm.DialogResult = DialogResult.OK;
			credForm.Close();
		};

		Button Cancel = new Button();
		Cancel.Text = "Cancel";
		Cancel.Size = new Size(75, 23);
		// Cancel sits 8 pixels left of OK on the same line, so OK must be positioned first.
		Cancel.Location = new Point(OK.Left - Cancel.Width - 8, credForm.ClientSize.Height - OK.Height - 8);
		Cancel.Name = "Cancel";
		Cancel.Click += delegate
		{
			credForm.DialogResult = DialogResult.Cancel;
			credForm.Close();
		};

		FlowLayoutPanel flow = new FlowLayoutPanel();

		flow.Location = new Point(8, 8);
		flow.Width = credForm.ClientSize.Width - 16;
		// The panel fills the client area above the buttons, with 8-pixel margins.
		flow.Height = credForm.ClientSize.Height - OK.Height - 16;
		flow.Controls.Add(lblInstructions);
		// Flow breaks put the instructions and the note on their own rows and end each label and
		// text-box pair, giving one field per row.
		flow.SetFlowBreak(lblInstructions, true);
		flow.Controls.Add(lblNote);
		flow.SetFlowBreak(lblNote, true);
		flow.Controls.Add(lblUsername);
		flow.Controls.Add(tbUsername);
		flow.SetFlowBreak(tbUsername, true);
		flow.Controls.Add(lblPassword);
		flow.Controls.Add(tbPassword);
		flow.SetFlowBreak(tbPassword, true);
		flow.Controls.Add(lblDomain);
		flow.Controls.Add(tbDomain);
		flow.SetFlowBreak(tbDomain, true);
		
		// Widths are set only after the boxes are in the panel, so Left already reflects their
		// position after the label. Each box stretches to 3 pixels short of the panel edge. For
		// example, a 300-pixel panel with a box at Left 70 gives a width of 227.
		tbDomain.Width = flow.ClientRectangle.Width - tbDomain.Left - 3;
		tbUsername.Width = flow.ClientRectangle.Width - tbUsername.Left - 3;
		tbPassword.Width = flow.ClientRectangle.Width - tbPassword.Left - 3;

		credForm.Controls.Add(flow);
		credForm.Controls.Add(OK);
		credForm.Controls.Add(Cancel);
		// Enter clicks OK and Escape clicks Cancel, running the same handlers as the buttons.
		credForm.AcceptButton = OK;
		credForm.CancelButton = Cancel;
		credForm.ShowDialog();

		// Any result other than OK, including closing the window, leaves nc null. Empty fields
		// still produce a credential made of empty strings.
		if (credForm.DialogResult == DialogResult.OK)
		{
			nc = new NetworkCredential(tbUsername.Text, tbPassword.Text, tbDomain.Text);
		}
		credForm.Dispose();
		return nc;
	}
	#endregion

	#region Private methods

	/// <summary>
	/// Measures every label with the container's Graphics and sets each one to the widest text plus
	/// 8 pixels. Every control passed must be a Label, because both loops cast each element and any
	/// other type throws InvalidCastException.
	/// </summary>
	private static void AlignLabels(Control control, params Control[] controlsToAlign)
	{
		Graphics g = control.CreateGraphics();
		float maxLabelWidth = 0f;
		foreach (Label aLabel in controlsToAlign)
		{
			SizeF labelSize = g.MeasureString(aLabel.Text, aLabel.Font);
			if(labelSize.Width > maxLabelWidth)
			{
				maxLabelWidth = labelSize.Width;
			}
		}
		g.Dispose();
		
		foreach (Label aLabel in controlsToAlign)
		{
			aLabel.Width = (int)maxLabelWidth + 8;
		}
	}
	#endregion
}
