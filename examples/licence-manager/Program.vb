' Example: drives the SYRINORPart licence manager library the way the product does and prints each result.
'   mono LicenceManagerExample.exe <licence file> <add-in folder> <proxy user> <proxy password>
' With http_proxy pointing at stubs/proxy/proxy.py (started with the same user and password), the
' post goes through the proxy: its 407 opens the proxy sign-in form, which this program fills in
' as a user would, and the retried post is answered by a small echo server on 127.0.0.1.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32

Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length < 4 Then
            Console.WriteLine("usage: LicenceManagerExample <licence file> <add-in folder> <proxy user> <proxy password>")
            Return 2
        End If
        Dim licenceFile As String = Path.GetFullPath(args(0))

        ' Licence manager and the authenticator around it, with the dialogs replaced by delegates.
        Dim manager As New LicenceManager()
        Console.WriteLine("reference count:     " & If(manager.ReferenceCount?.ToString(), "(none stored)"))
        manager.Credentials = New NetworkCredential(args(2), args(3))
        Dim authenticator As New ProxyAuthenticator(manager)
        authenticator.LicenceFileSource = Function() licenceFile
        authenticator.CredentialSource = Function() New NetworkCredential(args(2), args(3))
        authenticator.ResultSink = Sub(isLicensed, productName, loadStatus, activation, timestamp) _
            Console.WriteLine("  reported:          licensed={0} product={1} load={2} activation={3}", isLicensed, productName, loadStatus, activation)
        Console.WriteLine("try load+activate:   " & authenticator.TryLoadAndActivate())
        Console.WriteLine("try authenticate:    " & authenticator.TryAuthenticate())
        Console.WriteLine("validate:            " & manager.Validate(False).ToString())
        Console.WriteLine("register:            " & manager.RegisterWithKey(licenceFile).ToString())
        Console.WriteLine("register (saved):    " & manager.RegisterWithKey(licenceFile, licenceFile).ToString())
        Console.WriteLine("unregister:          " & manager.Unregister().ToString())
        Try
            Console.WriteLine("offline request:     " & manager.BuildRequest(licenceFile))
        Catch ex As Exception
            Console.WriteLine("offline request:     " & ex.GetType().Name & ": " & ex.Message)
        End Try
        Console.WriteLine("licensed / product:  " & manager.SelectedServerOnline & " / " & If(manager.CustomerCompany, "(none)"))

        ' A post through the proxy: the sign-in form is answered once, then cancelled.
        Dim port As Integer = StartEchoServer()
        Dim answered As Boolean = False
        Dim timer As New System.Windows.Forms.Timer() With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   For Each form As Form In Application.OpenForms
                                       Dim prompt As MainForm = TryCast(form, MainForm)
                                       If prompt IsNot Nothing Then
                                           Console.WriteLine("proxy prompt shown:  " & prompt.Text & " / " & prompt.AuthMsgLabel.Text)
                                           If answered Then
                                               prompt.CancelBtn.PerformClick()
                                           Else
                                               prompt.UserNameBox.Text = args(2)
                                               prompt.PasswordBox.Text = args(3)
                                               prompt.OkBtn.PerformClick()
                                               answered = True
                                           End If
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Using client As New ProxyAwareWebClient()
            Dim reply As String = client.WebPostString(New Uri("http://licence.localhost:" & port & "/"), "licence=posted")
            Console.WriteLine("post reply:          " & If(reply, "(none)"))
        End Using
        timer.Stop()
        Dim stored As NetworkCredential = CredentialStore2.LoadCredentials()
        Console.WriteLine("proxy user read back: " & If(stored?.UserName, "(none: the store's read path is a hidden string)"))

        ' Add-in files: the install folder is registered as an installer does, then patched.
        Registry.SetValue("HKEY_CURRENT_USER\Software\SYRINOR", "InstallDir", Path.GetFullPath(args(1)))
        RegistryConfigurator.PatchInstalledFiles(True)
        For Each file As String In Directory.GetFiles(args(1))
            Console.WriteLine("add-in file:         " & Path.GetFileName(file) & ": " & System.IO.File.ReadAllText(file).Trim())
        Next
        For Each name As String In Registry.CurrentUser.GetSubKeyNames()
            If name.StartsWith(StringTable.cTxt(1478108197), StringComparison.OrdinalIgnoreCase) Then Console.WriteLine("registered:          HKCU\" & name)
        Next
        RegistryConfigurator.RemoveRegistryKeys()
        Console.WriteLine("left after removal:  " & Registry.CurrentUser.GetSubKeyNames().Count(Function(n) n.StartsWith(StringTable.cTxt(1478108197), StringComparison.OrdinalIgnoreCase)))

        ' The machine-wide registry items.
        Console.WriteLine("HKLM write:          " & RegistryCleaner.RestoreListedValues(True, False, False, True))
        Console.WriteLine("HKLM check:          " & RegistryCleaner.VerifyListedKeys(False, True))
        Console.WriteLine("HKLM remove:         " & RegistryCleaner.DeleteListedKeys(False, False))
        Console.WriteLine("HKLM check after:    " & RegistryCleaner.VerifyListedKeys(False, True))
        Dim removed As Boolean
        RegistryCleaner.RemoveMatchingValues(removed)
        Console.WriteLine("binary values gone:  " & removed)
        Return 0
    End Function

    ''' <summary>
    ''' A server on 127.0.0.1 that answers each POST with the text it was sent.
    ''' </summary>
    Private Function StartEchoServer() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim worker As New Thread(Sub()
                                     Do
                                         Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                                             Dim reader As New StreamReader(stream, Encoding.ASCII)
                                             Dim length As Integer = 0
                                             Dim line As String = reader.ReadLine()
                                             Do While Not String.IsNullOrEmpty(line)
                                                 If line.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase) Then length = Integer.Parse(line.Substring(15).Trim())
                                                 line = reader.ReadLine()
                                             Loop
                                             Dim body(length - 1) As Char
                                             Dim read As Integer = 0
                                             Do While read < length
                                                 read += reader.Read(body, read, length - read)
                                             Loop
                                             Dim data As Byte() = Encoding.ASCII.GetBytes("echo: " & New String(body))
                                             Dim head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/plain" & vbCrLf & "Content-Length: " & data.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                                             stream.Write(head, 0, head.Length)
                                             stream.Write(data, 0, data.Length)
                                         End Using
                                     Loop
                                 End Sub) With {.IsBackground = True}
        worker.Start()
        Return CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function

End Module
