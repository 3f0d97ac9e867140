<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend NotInheritable Class UpdateDialog

  Private components As System.ComponentModel.IContainer

  Friend WithEvents picStatus As System.Windows.Forms.PictureBox
  Friend WithEvents lblStatus As System.Windows.Forms.Label
  Friend WithEvents cmdCancel As System.Windows.Forms.Button

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.picStatus = New System.Windows.Forms.PictureBox()
    Me.lblStatus = New System.Windows.Forms.Label()
    Me.cmdCancel = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    Me.picStatus.Location = New System.Drawing.Point(12, 12)
    Me.picStatus.Size = New System.Drawing.Size(32, 32)
    Me.picStatus.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.lblStatus.AutoEllipsis = True
    Me.lblStatus.Location = New System.Drawing.Point(56, 12)
    Me.lblStatus.Size = New System.Drawing.Size(260, 32)
    Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.cmdCancel.Location = New System.Drawing.Point(241, 56)
    Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
    Me.cmdCancel.Text = "Cancel"
    Me.CancelButton = Me.cmdCancel
    Me.ClientSize = New System.Drawing.Size(328, 91)
    Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.picStatus, Me.lblStatus, Me.cmdCancel})
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = My.Resources.AppName
    Me.ResumeLayout(False)
  End Sub
End Class
