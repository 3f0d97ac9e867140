' On the form's first Shown event only, puts the focus in the user-name box with its text
' selected; any failure is only traced and never raised.
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend NotInheritable Class CredentialPromptForm
  Inherits System.Windows.Forms.Form

  Private Sub CredentialPromptForm_Shown(sender As Object, e As EventArgs)
    If hasRun Then
      Exit Sub
    Else
      hasRun = True
    End If

    Try
      Me.ActiveControl = tbUser
      tbUser.SelectAll()
      tbUser.Focus()
    Catch ex As Exception
      Trace.WriteLine("FormSense_Shown: An exception occurred. Ex.Message=" & ex.Message & My.Resources.Msg050)
    End Try
  End Sub
End Class
