Imports System.IO

''' <summary>
''' File checks of the updater and the per-user support folder of the registry templates.
''' </summary>
Friend NotInheritable Class FileHelper

  ''' <summary>
  ''' Per-user support folder: the application data folder named after the product.
  ''' </summary>
  Friend Shared Function GetSupportDirectory() As String
    Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Resources.MsgTitlInfo)
  End Function

  ''' <summary>
  ''' True when the file can be written: its folder is created when missing, an existing file is
  ''' opened for writing, a new one is created and removed again.
  ''' </summary>
  Friend Shared Function mbCheckFileWriteAccess(fileName As String) As Boolean
    Try
      Directory.CreateDirectory(Path.GetDirectoryName(fileName))
      If File.Exists(fileName) Then
        File.Open(fileName, FileMode.Open, FileAccess.Write).Close()
      Else
        Dim probe As New FileStream(fileName, FileMode.CreateNew, FileAccess.Write, FileShare.None, 1, FileOptions.DeleteOnClose)
        probe.Close()
      End If
      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.Message)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Deletes the file when it exists; False when it is still there afterwards.
  ''' </summary>
  Friend Shared Function mbDeleteFile(fileName As String) As Boolean
    Try
      If File.Exists(fileName) Then File.Delete(fileName)
    Catch ex As Exception
      Trace.WriteLine(ex.Message)
    End Try
    Return Not File.Exists(fileName)
  End Function

  Friend Shared Function mbFileExists(fileName As String) As Boolean
    Return File.Exists(fileName)
  End Function
End Class
