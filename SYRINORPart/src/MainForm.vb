' A prompt form that tells the user which system proxy is used to reach a target address and
' collects a user name, password and domain. The constructor builds the controls, fills the
' message label and moves focus to the user name box on activation. Callers read the typed values
' through the three getters.
Imports System.Net
Imports System.Windows.Forms

Partial Friend Class MainForm

    ''' <summary>
    ''' Never read.
    ''' </summary>
    Private _isInitialized As Boolean = False

    Public Sub New(ByVal targetUri As Uri)
        InitializeComponents()

        ' Asks the system proxy settings which proxy serves targetUri and keeps its address as
        ' text for the message.
        Dim actualProxy As String = WebRequest.GetSystemWebProxy.GetProxy(targetUri).ToString
        ' GetLeftPart(UriPartial.Authority) keeps only the scheme, host and port of the target,
        ' with no path or query.
        AuthMsgLabel.Text = String.Format( _
                StringTable.GetString(1478117672), _
                    actualProxy, targetUri.GetLeftPart(UriPartial.Authority))
        AddHandler Me.Activated, AddressOf FocusInitialControl
    End Sub


    ''' <summary>
    ''' The user name box takes the focus when the form is activated.
    ''' </summary>
    Private Sub FocusInitialControl(ByVal sender As Object, ByVal e As EventArgs)
        UserNameBox.Focus()
    End Sub

    Friend Sub Noop()

    End Sub

    ''' <summary>
    ''' Each getter returns the raw box text, which is an empty string when nothing was typed.
    ''' </summary>
    Friend Function GetUserName() As String
        Return UserNameBox.Text
    End Function
    Friend Function GetPassword() As String
        Return PasswordBox.Text
    End Function
    Friend Function GetDomain() As String
        Return DomainBox.Text
    End Function

End Class
