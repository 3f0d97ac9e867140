Imports System.Net

''' <summary>
''' A download step that RetryingWebClient repeats after a proxy sign-in.
''' </summary>
Friend Delegate Function DownloadDelegate(address As Uri, value As String) As String

Partial Module Program

  ''' <summary>
  ''' The proxy credential of this process, loaded from the store or typed at the prompt.
  ''' </summary>
  Friend g_Network_Credential As NetworkCredential

  ''' <summary>
  ''' Runs the update dialog and returns its result.
  ''' </summary>
  Friend Function UpdateClient(thisVersion As Version, newVersion As Version, fromApp As Boolean, autoUpdate As Boolean) As Updates.UpdateResult
    Application.EnableVisualStyles()

    Using dialog As New UpdateDialog(thisVersion, newVersion, fromApp, autoUpdate)
      dialog.ShowDialog()
      dialog.DisposeResources()
      Return dialog.Result
    End Using
  End Function
End Module
