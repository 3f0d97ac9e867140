''' <summary>
''' The licence dialog shown at start. Accept closes it with Accepted True; Cancel, Escape or
''' closing the window leave Accepted False.
''' </summary>
Friend NotInheritable Class LicenceForm
	Inherits Form

	Private ReadOnly _acceptButton As New Button()
	Private ReadOnly _cancelButton As New Button()

	Public Sub New()
		Text = My.Application.Info.Title
		FormBorderStyle = FormBorderStyle.FixedDialog
		StartPosition = FormStartPosition.CenterScreen
		ClientSize = New Drawing.Size(260, 60)

		_acceptButton.Text = "Accept"
		_acceptButton.DialogResult = Windows.Forms.DialogResult.OK
		_acceptButton.SetBounds(40, 18, 80, 24)
		_cancelButton.Text = "Cancel"
		_cancelButton.DialogResult = Windows.Forms.DialogResult.Cancel
		_cancelButton.SetBounds(140, 18, 80, 24)
		Controls.Add(_acceptButton)
		Controls.Add(_cancelButton)
		AcceptButton = _acceptButton
		CancelButton = _cancelButton
	End Sub

	Friend ReadOnly Property Accepted() As Boolean
		Get
			Return DialogResult = Windows.Forms.DialogResult.OK
		End Get
	End Property

End Class
