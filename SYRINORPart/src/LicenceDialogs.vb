Imports System.Net

''' <summary>
''' The dialogs ProxyAuthenticator shows when no delegate replaces them.
''' </summary>
Friend MustInherit Class DialogBase

    Friend MustOverride Sub ShowDetails(ByVal isLicensed As Boolean, ByVal productName As String, ByVal loadStatus As Nullable(Of LicenceStatus), ByVal activation As Nullable(Of ActivationResult), ByVal timestamp As DateTime)

    Friend MustOverride Function PickLicenceFile() As String

    Friend MustOverride Function AskProxyCredentials() As NetworkCredential

End Class

''' <summary>
''' Windows Forms dialogs: a message with the licence details, a licence-file picker and the proxy
''' sign-in form (MainForm) for the licence server.
''' </summary>
Friend NotInheritable Class LicenceDialogs
    Inherits DialogBase

    ''' <summary>
    ''' A missing status is shown as N/A; the time is shown in UTC.
    ''' </summary>
    Friend Overrides Sub ShowDetails(ByVal isLicensed As Boolean, ByVal productName As String, ByVal loadStatus As Nullable(Of LicenceStatus), ByVal activation As Nullable(Of ActivationResult), ByVal timestamp As DateTime)
        MessageBox.Show(String.Join(Environment.NewLine, isLicensed, productName, _
            If(loadStatus.HasValue, loadStatus.Value.ToString(), "N/A"), _
            If(activation.HasValue, activation.Value.ToString(), "N/A"), _
            timestamp.ToUniversalTime()), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Returns an empty string when the user cancels.
    ''' </summary>
    Friend Overrides Function PickLicenceFile() As String
        Using dlg As New OpenFileDialog()
            dlg.CheckFileExists = True
            dlg.Multiselect = False
            dlg.ShowDialog()
            Return dlg.FileName
        End Using
    End Function

    ''' <summary>
    ''' Nothing when the user cancels.
    ''' </summary>
    Friend Overrides Function AskProxyCredentials() As NetworkCredential
        Using dlg As New MainForm(New Uri(StringTable.nq(1478120651)))
            If dlg.ShowDialog() = DialogResult.OK Then
                Return New NetworkCredential(dlg.GetUserName(), dlg.GetPassword(), dlg.GetDomain())
            End If
        End Using
        Return Nothing
    End Function

End Class
