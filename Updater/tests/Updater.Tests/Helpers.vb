Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' HTTP server on 127.0.0.1 for the tests: serves Files by path, optionally only to requests that
''' carry the Basic proxy sign-in ProxyUser:ProxyPassword (else 407), and holds the reply for
''' DelayPath back by a few seconds.
''' </summary>
Friend NotInheritable Class LoopbackServer
  Implements IDisposable

  Private ReadOnly _listener As New TcpListener(IPAddress.Loopback, 0)
  Friend ReadOnly Files As New Dictionary(Of String, String)
  Friend ReadOnly Requests As New List(Of String)
  Friend ProxyUser, ProxyPassword, DelayPath As String

  Friend Sub New()
    _listener.Start()
    Dim loopThread As New Thread(AddressOf Serve) With {.IsBackground = True}
    loopThread.Start()
  End Sub

  Friend ReadOnly Property Port As Integer
    Get
      Return CType(_listener.LocalEndpoint, IPEndPoint).Port
    End Get
  End Property

  Friend Function Url(path As String) As String
    Return "http://127.0.0.1:" & Port & path
  End Function

  Private Sub Serve()
    Try
      Do
        Dim client As TcpClient = _listener.AcceptTcpClient()
        Dim worker As New Thread(Sub() Answer(client)) With {.IsBackground = True}
        worker.Start()
      Loop
    Catch ex As Exception
    End Try
  End Sub

  Private Sub Answer(client As TcpClient)
    Using client
      Dim stream As NetworkStream = client.GetStream()
      Dim reader As New StreamReader(stream, Encoding.ASCII)
      Dim first As String = reader.ReadLine()
      ' The updater's online probe connects and closes without a request.
      If first Is Nothing Then Return
      Dim target As String = first.Split(" "c)(1)
      Dim auth As String = Nothing
      Dim line As String = reader.ReadLine()
      While Not String.IsNullOrEmpty(line)
        If line.StartsWith("Proxy-Authorization:", StringComparison.OrdinalIgnoreCase) Then auth = line.Substring(20).Trim()
        line = reader.ReadLine()
      End While
      Dim path As String = If(target.StartsWith("/"), target, New Uri(target).AbsolutePath)
      SyncLock Requests
        Requests.Add(path)
      End SyncLock

      Dim status As String = "404 Not Found", header As String = "", body As String = ""
      If ProxyUser IsNot Nothing AndAlso auth <> "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(ProxyUser & ":" & ProxyPassword)) Then
        status = "407 Proxy Authentication Required"
        header = "Proxy-Authenticate: Basic realm=""test""" & vbCrLf
      ElseIf Files.ContainsKey(path) Then
        status = "200 OK"
        body = Files(path)
        If path = DelayPath Then Thread.Sleep(4000)
      End If
      Dim reply As Byte() = Encoding.UTF8.GetBytes("HTTP/1.1 " & status & vbCrLf & header & "Content-Length: " & Encoding.UTF8.GetByteCount(body) & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & body)
      Try
        stream.Write(reply, 0, reply.Length)
      Catch ex As IOException
      End Try
    End Using
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    _listener.Stop()
  End Sub
End Class

''' <summary>
''' Answers the windows that a job opens: every 200 ms each visible form is handed to answer.
''' </summary>
Friend NotInheritable Class DialogAnswerer
  Implements IDisposable

  Private ReadOnly _timer As New System.Windows.Forms.Timer() With {.Interval = 200}

  Friend Sub New(answer As Action(Of Form))
    AddHandler _timer.Tick, Sub()
                              For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                ' Outside the tick, so a window that the answer opens gets answered too.
                                If f.Visible Then f.BeginInvoke(answer, f)
                              Next
                            End Sub
    _timer.Start()
  End Sub

  Friend Shared Function IsMessageBox(f As Form) As Boolean
    Return f.GetType().Name.Contains("MessageBox")
  End Function

  Public Sub Dispose() Implements IDisposable.Dispose
    _timer.Dispose()
  End Sub
End Class
