<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private _components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponents()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.TitleGroup = New System.Windows.Forms.GroupBox()
        Me.OkBtn = New System.Windows.Forms.Button()
        Me.UserNameBox = New System.Windows.Forms.TextBox()
        Me.UserNameLabel = New System.Windows.Forms.Label()
        Me.PasswordBox = New System.Windows.Forms.TextBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.DomainBox = New System.Windows.Forms.TextBox()
        Me.DomainLabel = New System.Windows.Forms.Label()
        Me.AuthMsgLabel = New System.Windows.Forms.Label()
        Me.TitleGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'CancelBtn
        '
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(379, 168)
        Me.CancelBtn.Name = StringTable.GetString(1478131099)
        Me.CancelBtn.Size = New System.Drawing.Size(87, 23)
        Me.CancelBtn.TabIndex = 8
        Me.CancelBtn.Text = StringTable.GetString(1478131113)
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'TitleGroup
        '
        Me.TitleGroup.BackColor = System.Drawing.Color.White
        Me.TitleGroup.Controls.Add(Me.AuthMsgLabel)
        Me.TitleGroup.Font = New System.Drawing.Font(StringTable.GetString(1478129998), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleGroup.Location = New System.Drawing.Point(-3, -9)
        Me.TitleGroup.Name = StringTable.GetString(1478117757)
        Me.TitleGroup.Size = New System.Drawing.Size(490, 73)
        Me.TitleGroup.TabIndex = 0
        Me.TitleGroup.TabStop = False
        '
        'OkBtn
        '
        Me.OkBtn.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkBtn.Location = New System.Drawing.Point(286, 168)
        Me.OkBtn.Name = StringTable.GetString(1478117747)
        Me.OkBtn.Size = New System.Drawing.Size(87, 23)
        Me.OkBtn.TabIndex = 7
        Me.OkBtn.Text = StringTable.GetString(1478120167)
        Me.OkBtn.UseVisualStyleBackColor = True
        '
        'UserNameBox
        '
        Me.UserNameBox.Font = New System.Drawing.Font(StringTable.GetString(1478129998), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserNameBox.Location = New System.Drawing.Point(89, 79)
        Me.UserNameBox.Name = StringTable.GetString(1478118021)
        Me.UserNameBox.Size = New System.Drawing.Size(377, 21)
        Me.UserNameBox.TabIndex = 2
        '
        'UserNameLabel
        '
        Me.UserNameLabel.AutoSize = True
        Me.UserNameLabel.Font = New System.Drawing.Font(StringTable.GetString(1478129998), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserNameLabel.Location = New System.Drawing.Point(8, 83)
        Me.UserNameLabel.MaximumSize = New System.Drawing.Size(488, 0)
        Me.UserNameLabel.Name = StringTable.GetString(1478118033)
        Me.UserNameLabel.Size = New System.Drawing.Size(62, 13)
        Me.UserNameLabel.TabIndex = 1
        Me.UserNameLabel.Text = StringTable.GetString(1478118049)
        '
        'PasswordBox
        '
        Me.PasswordBox.Font = New System.Drawing.Font(StringTable.GetString(1478129998), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PasswordBox.Location = New System.Drawing.Point(89, 106)
        Me.PasswordBox.Name = StringTable.GetString(1478118067)
        Me.PasswordBox.Size = New System.Drawing.Size(377, 21)
        Me.PasswordBox.TabIndex = 4
        Me.PasswordBox.UseSystemPasswordChar = True
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Font = New System.Drawing.Font(StringTable.GetString(1478129998), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PasswordLabel.Location = New System.Drawing.Point(8, 110)
        Me.PasswordLabel.MaximumSize = New System.Drawing.Size(488, 0)
        Me.PasswordLabel.Name = StringTable.GetString(1478118111)
        Me.PasswordLabel.Size = New System.Drawing.Size(57, 13)
        Me.PasswordLabel.TabIndex = 3
        Me.PasswordLabel.Text = StringTable.GetString(1478118127)
        '
        'DomainBox
        '
        Me.DomainBox.Font = New System.Drawing.Font(StringTable.GetString(1478129998), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DomainBox.Location = New System.Drawing.Point(89, 133)
        Me.DomainBox.Name = StringTable.GetString(1478118142)
        Me.DomainBox.Size = New System.Drawing.Size(377, 21)
        Me.DomainBox.TabIndex = 6
        '
        'DomainLabel
        '
        Me.DomainLabel.AutoSize = True
        Me.DomainLabel.Font = New System.Drawing.Font(StringTable.GetString(1478129998), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DomainLabel.Location = New System.Drawing.Point(8, 137)
        Me.DomainLabel.MaximumSize = New System.Drawing.Size(488, 0)
        Me.DomainLabel.Name = StringTable.GetString(1478117896)
        Me.DomainLabel.Size = New System.Drawing.Size(46, 13)
        Me.DomainLabel.TabIndex = 5
        Me.DomainLabel.Text = StringTable.GetString(1478117918)
        '
        'AuthMsgLabel
        '
        Me.AuthMsgLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AuthMsgLabel.Font = New System.Drawing.Font(StringTable.GetString(1478129998), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AuthMsgLabel.Location = New System.Drawing.Point(3, 17)
        Me.AuthMsgLabel.Name = StringTable.GetString(1478117935)
        Me.AuthMsgLabel.Size = New System.Drawing.Size(484, 53)
        Me.AuthMsgLabel.TabIndex = 1
        Me.AuthMsgLabel.Text = StringTable.GetString(1478117948)
        '
        'MainForm
        '
        Me.AcceptButton = Me.OkBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(474, 199)
        Me.Controls.Add(Me.DomainBox)
        Me.Controls.Add(Me.DomainLabel)
        Me.Controls.Add(Me.PasswordBox)
        Me.Controls.Add(Me.PasswordLabel)
        Me.Controls.Add(Me.UserNameBox)
        Me.Controls.Add(Me.UserNameLabel)
        Me.Controls.Add(Me.OkBtn)
        Me.Controls.Add(Me.TitleGroup)
        Me.Controls.Add(Me.CancelBtn)
        Me.Font = New System.Drawing.Font(StringTable.GetString(1478129998), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = StringTable.GetString(1478118005)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = StringTable.GetString(1478118293)
        Me.TitleGroup.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents TitleGroup As System.Windows.Forms.GroupBox
    Friend WithEvents OkBtn As System.Windows.Forms.Button
    Friend WithEvents UserNameBox As System.Windows.Forms.TextBox
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents DomainBox As System.Windows.Forms.TextBox
    Friend WithEvents DomainLabel As System.Windows.Forms.Label
    Friend WithEvents AuthMsgLabel As System.Windows.Forms.Label
End Class
