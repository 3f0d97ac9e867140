Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' A proxy on 127.0.0.1 for the tests: a request without the Basic sign-in User:Password gets 407,
''' a signed-in one is answered with "echo: " and the text it carried.
''' </summary>
Friend NotInheritable Class SigningProxy
    Private ReadOnly _listener As New TcpListener(IPAddress.Loopback, 0)
    Friend ReadOnly Expected As String
    Friend Demands As Integer

    Friend Sub New(ByVal user As String, ByVal password As String)
        Expected = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(user & ":" & password))
        _listener.Start()
        Dim worker As New Thread(AddressOf Serve) With {.IsBackground = True}
        worker.Start()
    End Sub

    Friend ReadOnly Property Address As String
        Get
            Return "http://127.0.0.1:" & CType(_listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Private Sub Serve()
        Do
            Dim client As TcpClient = _listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Answer(client)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    ''' <summary>
    ''' Answers the requests of one kept-alive connection until the client closes it.
    ''' </summary>
    Private Sub Answer(ByVal client As TcpClient)
        Try
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim line As String = reader.ReadLine()
            Do While line IsNot Nothing
                Dim length As Integer = 0
                Dim auth As String = ""
                Do While Not String.IsNullOrEmpty(line)
                    If line.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase) Then length = Integer.Parse(line.Substring(15).Trim())
                    If line.StartsWith("Proxy-Authorization:", StringComparison.OrdinalIgnoreCase) Then auth = line.Substring(20).Trim()
                    line = reader.ReadLine()
                Loop
                Dim body(Math.Max(length, 1) - 1) As Char
                Dim read As Integer = 0
                Do While read < length
                    read += reader.Read(body, read, length - read)
                Loop
                Dim head As String, data As String = ""
                If auth = Expected Then
                    data = "echo: " & New String(body, 0, length)
                    head = "HTTP/1.1 200 OK"
                Else
                    Interlocked.Increment(Demands)
                    head = "HTTP/1.1 407 Proxy Authentication Required" & vbCrLf & "Proxy-Authenticate: Basic realm=""proxy"""
                End If
                Dim bytes As Byte() = Encoding.ASCII.GetBytes(head & vbCrLf & "Content-Length: " & data.Length & vbCrLf & vbCrLf & data)
                stream.Write(bytes, 0, bytes.Length)
                line = reader.ReadLine()
            Loop
        Catch ex As IOException
        Finally
            client.Close()
        End Try
    End Sub
End Class

''' <summary>
''' Answers the proxy sign-in form (MainForm) as a user would: each entry of Answers is used for
''' one showing, Nothing clicks Cancel.
''' </summary>
Friend NotInheritable Class PromptAnswerer
    Implements IDisposable
    Private ReadOnly _timer As New System.Windows.Forms.Timer() With {.Interval = 200}
    Friend ReadOnly Answers As New Queue(Of NetworkCredential)
    Friend Shown As Integer

    Friend Sub New(ByVal ParamArray answers As NetworkCredential())
        For Each answer As NetworkCredential In answers
            Me.Answers.Enqueue(answer)
        Next
        AddHandler _timer.Tick, AddressOf Answer
        _timer.Start()
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each form As Form In Application.OpenForms
            Dim prompt As MainForm = TryCast(form, MainForm)
            If prompt IsNot Nothing AndAlso prompt.Visible Then
                Shown += 1
                Dim answer As NetworkCredential = If(Answers.Count > 0, Answers.Dequeue(), Nothing)
                If answer Is Nothing Then
                    prompt.CancelBtn.PerformClick()
                Else
                    prompt.UserNameBox.Text = answer.UserName
                    prompt.PasswordBox.Text = answer.Password
                    prompt.DomainBox.Text = answer.Domain
                    prompt.OkBtn.PerformClick()
                End If
                Return
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class

''' <summary>
''' The licence service as a scripted sequence of replies, to drive ProxyAuthenticator's branches.
''' </summary>
Friend NotInheritable Class ScriptedService
    Implements IProxyService
    Friend ReadOnly Probes As New Queue(Of RegistrationStatus)
    Friend ReadOnly Loads As New Queue(Of LicenceStatus)
    Friend ReadOnly Activations As New Queue(Of ActivationResult)
    Friend ReadOnly Used As New List(Of NetworkCredential)
    Friend ReadOnly Calls As New List(Of String)
    Friend Loaded As Boolean

    Public Sub UseCredential(ByVal credential As NetworkCredential) Implements IProxyService.UseCredential
        Used.Add(credential)
    End Sub
    Public Function Probe() As RegistrationStatus Implements IProxyService.Probe
        Calls.Add("Probe")
        Return Probes.Dequeue()
    End Function
    Public ReadOnly Property IsLicenceLoaded As Boolean Implements IProxyService.IsLicenceLoaded
        Get
            Return Loaded
        End Get
    End Property
    Public Function LoadLicence(ByVal licenceFilename As String) As LicenceStatus Implements IProxyService.LoadLicence
        Calls.Add("Load " & licenceFilename)
        Return Loads.Dequeue()
    End Function
    Public ReadOnly Property IsLicensed As Boolean Implements IProxyService.IsLicensed
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property GetProductName As String Implements IProxyService.GetProductName
        Get
            Return "product"
        End Get
    End Property
    Public Function Activate(ByVal forceCheck As Boolean) As ActivationResult Implements IProxyService.Activate
        Calls.Add("Activate " & forceCheck)
        Return Activations.Dequeue()
    End Function
End Class

Friend Module Stored
    ''' <summary>
    ''' The proxy user name CredentialStore2 holds in HKEY_CURRENT_USER, decrypted; Nothing when none.
    ''' </summary>
    Friend Function StoredUser() As String
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(StringTable.cTxt(1478111130) & "\" & StringTable.cTxt(1478129324))
            Dim value As Object = If(key Is Nothing, Nothing, key.GetValue(StringTable.cTxt(1478105159)))
            Return If(value Is Nothing, Nothing, CredentialStore2.DecryptString(CStr(value)))
        End Using
    End Function
End Module
