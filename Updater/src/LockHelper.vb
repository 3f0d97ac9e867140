Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Location of the temporary update version file and the online probe of the updater.
''' </summary>
Friend Module LockHelper

  ''' <summary>
  ''' The update version file in the user's temporary update folder.
  ''' </summary>
  Friend Function mstrGetTempfile() As String
    Return Path.Combine(SYRINOR.Folders.UpdatesDirectory(), Path.GetFileName(New Uri(My.Settings.UpdateVersionFileUrl).LocalPath))
  End Function

  ''' <summary>
  ''' True when a connection to the update server, or to the proxy that serves its address, opens
  ''' within timeout milliseconds. With checkServer False only a network interface is required.
  ''' fileName is the file the check is made for; it is not read.
  ''' </summary>
  Friend Function mbIsOnline(fileName As String, checkServer As Boolean, timeout As Integer) As Boolean
    If Not checkServer Then Return NetworkInformation.NetworkInterface.GetIsNetworkAvailable()

    Try
      Dim address As New Uri(My.Settings.UpdateVersionFileUrl)
      Dim proxy As IWebProxy = WebRequest.DefaultWebProxy
      Dim target As Uri = If(proxy Is Nothing, address, proxy.GetProxy(address))
      Using client As New TcpClient()
        Return client.ConnectAsync(target.Host, target.Port).Wait(timeout) AndAlso client.Connected
      End Using
    Catch ex As Exception
      Trace.WriteLine(ex.Message)
      Return False
    End Try
  End Function
End Module
