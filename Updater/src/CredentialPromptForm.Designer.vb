Partial Friend NotInheritable Class CredentialPromptForm

  ' True once the first Shown has put the focus on the user box.
  Private hasRun As Boolean

  Friend WithEvents lblInfo As System.Windows.Forms.Label
  Friend WithEvents lblUser As System.Windows.Forms.Label
  Friend WithEvents lblPassword As System.Windows.Forms.Label
  Friend WithEvents lblDomain As System.Windows.Forms.Label
  Friend WithEvents tbUser As System.Windows.Forms.TextBox
  Friend WithEvents tbPassword As System.Windows.Forms.TextBox
  Friend WithEvents tbDomain As System.Windows.Forms.TextBox
  Friend WithEvents btnOK As System.Windows.Forms.Button
  Friend WithEvents btnCancel As System.Windows.Forms.Button

  ''' <summary>
  ''' Asks for the proxy sign-in needed to reach address.
  ''' </summary>
  Public Sub New(address As Uri)
    InitializeComponent()
    Dim proxy As System.Net.IWebProxy = System.Net.WebRequest.DefaultWebProxy
    lblInfo.Text = String.Format("{0}{1}{2}", If(proxy Is Nothing, address, proxy.GetProxy(address)), Environment.NewLine, address.GetLeftPart(UriPartial.Authority))
    AddHandler Me.Shown, AddressOf CredentialPromptForm_Shown
  End Sub

  Public Function UserName() As String
    Return tbUser.Text
  End Function

  Public Function Password() As String
    Return tbPassword.Text
  End Function

  Public Function Domain() As String
    Return tbDomain.Text
  End Function

  Private Sub InitializeComponent()
    Me.lblInfo = New System.Windows.Forms.Label()
    Me.lblUser = New System.Windows.Forms.Label()
    Me.lblPassword = New System.Windows.Forms.Label()
    Me.lblDomain = New System.Windows.Forms.Label()
    Me.tbUser = New System.Windows.Forms.TextBox()
    Me.tbPassword = New System.Windows.Forms.TextBox()
    Me.tbDomain = New System.Windows.Forms.TextBox()
    Me.btnOK = New System.Windows.Forms.Button()
    Me.btnCancel = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    Me.lblInfo.Location = New System.Drawing.Point(12, 9)
    Me.lblInfo.Size = New System.Drawing.Size(300, 36)
    Me.lblUser.Location = New System.Drawing.Point(12, 52)
    Me.lblUser.Size = New System.Drawing.Size(80, 20)
    Me.lblUser.Text = "User"
    Me.tbUser.Location = New System.Drawing.Point(100, 50)
    Me.tbUser.Size = New System.Drawing.Size(212, 20)
    Me.lblPassword.Location = New System.Drawing.Point(12, 78)
    Me.lblPassword.Size = New System.Drawing.Size(80, 20)
    Me.lblPassword.Text = "Password"
    Me.tbPassword.Location = New System.Drawing.Point(100, 76)
    Me.tbPassword.Size = New System.Drawing.Size(212, 20)
    Me.tbPassword.UseSystemPasswordChar = True
    Me.lblDomain.Location = New System.Drawing.Point(12, 104)
    Me.lblDomain.Size = New System.Drawing.Size(80, 20)
    Me.lblDomain.Text = "Domain"
    Me.tbDomain.Location = New System.Drawing.Point(100, 102)
    Me.tbDomain.Size = New System.Drawing.Size(212, 20)
    Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.btnOK.Location = New System.Drawing.Point(156, 134)
    Me.btnOK.Size = New System.Drawing.Size(75, 23)
    Me.btnOK.Text = "OK"
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancel.Location = New System.Drawing.Point(237, 134)
    Me.btnCancel.Size = New System.Drawing.Size(75, 23)
    Me.btnCancel.Text = "Cancel"
    Me.AcceptButton = Me.btnOK
    Me.CancelButton = Me.btnCancel
    Me.ClientSize = New System.Drawing.Size(324, 169)
    Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblInfo, Me.lblUser, Me.tbUser, Me.lblPassword, Me.tbPassword, Me.lblDomain, Me.tbDomain, Me.btnOK, Me.btnCancel})
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = My.Resources.MsgTitlInfo
    Me.ResumeLayout(False)
  End Sub
End Class
