Imports System.ComponentModel
Imports System.IO

Partial Friend NotInheritable Class UpdateDialog

  Private Enum DownloadedImageStatus
    _Checking
    _Downloaded
    _Failed
  End Enum

  Private mbUpdatesAvailable As Boolean
  Private mbStartupFromMainForm As Boolean
  Private mbAutoUpdate As Boolean
  Private mbDLUpdateCheckFileComplete As Boolean
  Private mbCancelRequest As Boolean
  Private mobjUpdateVersion As Version
  Private mobjThisVersion As Version
  Private mobjNewVersion As Version
  Private WithEvents mobjWebClient As RetryingWebClient
  ' A dialog closed before the update ends counts as cancelled.
  Private mDLUpdateCheckFileError As Updates.UpdateResult = Updates.UpdateResult._Cancelled
  Private mTimer As System.Windows.Forms.Timer
  Private mTimerShowProgress As System.Windows.Forms.Timer
  Private mstrTempInifile As String
  Private mstrInstallerFile As String
  Private mstrUserName As String
  Private mstrPassword As String
  Private ReadOnly mToolTip As New FadingToolTip()

  ''' <summary>
  ''' thisVersion: the installed version (Nothing when unknown); newVersion: the version whose
  ''' installer is downloaded, else the server's; fromApp: started from the main program;
  ''' autoUpdate: a forced check goes on to the update.
  ''' </summary>
  Friend Sub New(thisVersion As Version, newVersion As Version, fromApp As Boolean, autoUpdate As Boolean)
    InitializeComponent()
    mobjThisVersion = thisVersion
    mobjNewVersion = newVersion
    mbStartupFromMainForm = fromApp
    mbAutoUpdate = autoUpdate
    mobjWebClient = New RetryingWebClient()
  End Sub

  Friend ReadOnly Property Result As Updates.UpdateResult
    Get
      Return mDLUpdateCheckFileError
    End Get
  End Property

  Private Sub UpdateDialog_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    If CheckPrerequisites() Then
      CheckUpdateVersion(True)
    Else
      DialogResult = DialogResult.Abort
    End If
  End Sub

  Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
    CancelCancelRequest()
  End Sub

  Private Sub ChangeStatusImage(status As DownloadedImageStatus)
    Select Case status
      Case DownloadedImageStatus._Checking
        picStatus.Image = SystemIcons.Question.ToBitmap()
      Case DownloadedImageStatus._Downloaded
        picStatus.Image = SystemIcons.Information.ToBitmap()
      Case Else
        picStatus.Image = SystemIcons.Error.ToBitmap()
    End Select
    ' The full status text, wrapped, for a label too short to show it.
    mToolTip.SetWrappedText(lblStatus, Me.Text, lblStatus.Text)
    Me.Refresh()
  End Sub

  Private Function GetUrlUpdateVersionFile() As String
    Return My.Settings.UpdateVersionFileUrl
  End Function

  Private Function WebRequestInProgress() As Boolean
    Return mobjWebClient IsNot Nothing AndAlso mobjWebClient.IsBusy
  End Function

  ''' <summary>
  ''' Ends the dialog when nothing newer is on the server, else goes on to the download with the
  ''' proxy sign-in that reached the server.
  ''' </summary>
  Private Sub PerformUpdate()
    mbDLUpdateCheckFileComplete = True

    If Not mbUpdatesAvailable Then
      mDLUpdateCheckFileError = Updates.UpdateResult._NoUpdateAvailable
      DialogResult = DialogResult.OK
      Return
    End If

    If g_Network_Credential IsNot Nothing Then
      mstrUserName = g_Network_Credential.UserName
      mstrPassword = g_Network_Credential.Password
    End If
    ReturnToCallingProgram(False, Nothing)
  End Sub

  ''' <summary>
  ''' Downloads the installer, named after the version, from the folder of the version file into
  ''' the folder of the temporary version file.
  ''' </summary>
  Private Sub StartUpdateDownload()
    Dim installer As String = My.Resources.strName & "-" & If(mobjNewVersion, mobjUpdateVersion).ToString() & ".msi"

    mstrInstallerFile = Path.Combine(Path.GetDirectoryName(mstrTempInifile), installer)
    lblStatus.Text = installer
    ChangeStatusImage(DownloadedImageStatus._Checking)
    ' From now on the cancel button asks before it stops the download.
    mbCancelRequest = True
    mobjWebClient.DownloadFileAsync(New Uri(New Uri(GetUrlUpdateVersionFile()), installer), mstrInstallerFile)
  End Sub

  Private Sub mobjWebClient_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles mobjWebClient.DownloadFileCompleted
    mbCancelRequest = False

    If e.Cancelled Then
      mDLUpdateCheckFileError = Updates.UpdateResult._Cancelled
      DialogResult = DialogResult.Cancel
    ElseIf e.Error IsNot Nothing Then
      Trace.WriteLine(e.Error.Message)
      mDLUpdateCheckFileError = Updates.UpdateResult._GeneralError
      DialogResult = DialogResult.Cancel
    Else
      mDLUpdateCheckFileError = Updates.UpdateResult._Success
      DialogResult = DialogResult.OK
    End If
    Me.Close()
  End Sub
End Class
