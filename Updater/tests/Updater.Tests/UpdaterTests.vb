Imports System.IO
Imports System.Reflection

''' <summary>
''' The updater's jobs: start, prerequisites, version check, update download, proxy sign-in,
''' credential store and the wrapped tooltip, against a loopback server of the test's own.
''' </summary>
Public Class UpdaterTests
  Implements IDisposable

  Private ReadOnly _server As New LoopbackServer()

  Public Sub New()
    _server.Files("/version.txt") = "2.0.0.0"
    _server.Files("/SYRINOR-2.0.0.0.msi") = "installer"
    My.MySettings.Default("UpdateVersionFileUrl") = _server.Url("/version.txt")
    g_Network_Credential = Nothing
    CredentialStore.ClearCredentials()
    FileHelper.mbDeleteFile(LockHelper.mstrGetTempfile())
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    _server.Dispose()
    CredentialStore.ClearCredentials()
  End Sub

  ' As a person would: confirm each message box, then press Cancel on the dialog left open.
  Private Shared Sub ConfirmThenCancel(f As Form)
    If DialogAnswerer.IsMessageBox(f) Then
      f.DialogResult = DialogResult.Yes
    ElseIf TypeOf f Is UpdateDialog AndAlso Application.OpenForms.Count = 1 Then
      CType(f, UpdateDialog).cmdCancel.PerformClick()
    End If
  End Sub

  Private Shared Function Run(answer As Action(Of Form), action As Func(Of Integer)) As Integer
    Using answerer As New DialogAnswerer(answer)
      Return action()
    End Using
  End Function

  ' The server's version can't pass the check with the string table's placeholder, so these
  ' dialogs start with the version already fetched.
  Private Function RunFetched(thisVersion As Version, answer As Action(Of Form)) As Updates.UpdateResult
    Using dialog As New UpdateDialog(thisVersion, Nothing, True, False)
      GetType(UpdateDialog).GetField("mobjUpdateVersion", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(dialog, New Version(2, 0, 0, 0))
      Run(answer, Function() dialog.ShowDialog())
      dialog.DisposeResources()
      Return dialog.Result
    End Using
  End Function

  <Theory>
  <InlineData("1.0.0.0 2.0.0.0 True False", CInt(Updates.UpdateResult._UpdateCheckFailed))>
  <InlineData("", CInt(Updates.UpdateResult._Cancelled))>
  Public Sub Main_RunsTheCheckAndReturnsItsResult(args As String, expected As Integer)
    ' The reply lacks the hidden entry, so the check fails: from the program that is Abort with
    ' _UpdateCheckFailed; otherwise (no flag) a message and the
    ' dialog stays open until cancelled.
    Dim code As Integer = Run(AddressOf ConfirmThenCancel, Function() Program.Main(args.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)))

    Assert.Equal(expected, code)
    Assert.Contains("/version.txt", _server.Requests)
  End Sub

  <Fact>
  Public Sub ParseFlag_TextThatIsNoBooleanGivesTheDefault()
    Assert.True(Program.ParseFlag("maybe", True))
    Assert.False(Program.ParseFlag("False", True))
  End Sub

  <Fact>
  Public Sub Prerequisites_UnreachableServerIsOffline()
    Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
    probe.Start()
    My.MySettings.Default("UpdateVersionFileUrl") = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/version.txt"
    probe.Stop()

    Assert.Equal(Updates.UpdateResult._Offline, CType(Run(AddressOf ConfirmThenCancel, Function() UpdateClient(Nothing, Nothing, True, False)), Updates.UpdateResult))
    Assert.Empty(_server.Requests)
  End Sub

  <Fact>
  Public Sub Prerequisites_UnwritableVersionFileStopsTheCheck()
    Dim path As String = LockHelper.mstrGetTempfile()
    Directory.CreateDirectory(path)
    Try
      Assert.Equal(Updates.UpdateResult._NoFilePermission, CType(Run(AddressOf ConfirmThenCancel, Function() UpdateClient(Nothing, Nothing, True, False)), Updates.UpdateResult))
      Assert.Empty(_server.Requests)
    Finally
      Directory.Delete(path)
    End Try
  End Sub

  <Fact>
  Public Sub Prerequisites_OldVersionFileIsRemovedBeforeTheCheck()
    Dim path As String = LockHelper.mstrGetTempfile()
    File.WriteAllText(path, "1.0.0.0")

    Assert.Equal(Updates.UpdateResult._UpdateCheckFailed, CType(Run(AddressOf ConfirmThenCancel, Function() UpdateClient(Nothing, Nothing, True, False)), Updates.UpdateResult))
    Assert.False(File.Exists(path))
  End Sub

  <Theory>
  <InlineData(Nothing)>
  <InlineData("alice")>
  Public Sub Update_NewerServerVersionDownloadsTheInstaller(user As String)
    ' The proxy sign-in that reached the server, if any, is stored before the download.
    If user IsNot Nothing Then g_Network_Credential = New NetworkCredential(user, "s3cret")
    ' "1.2" is not four numbers, so this version is unknown and any server version is newer.
    Dim result As Updates.UpdateResult = RunFetched(SYRINOR.Toolkit.VersionFromString("1.2", False), AddressOf ConfirmThenCancel)

    Assert.Equal(Updates.UpdateResult._Success, result)
    Assert.Equal("installer", File.ReadAllText(Path.Combine(Path.GetDirectoryName(LockHelper.mstrGetTempfile()), "SYRINOR-2.0.0.0.msi")))
    Assert.Equal(user, CredentialStore.LoadCredentials()?.UserName)
  End Sub

  <Fact>
  Public Sub Update_SameVersionEndsWithoutDownload()
    Assert.Equal(Updates.UpdateResult._NoUpdateAvailable, RunFetched(New Version(2, 0, 0, 0), AddressOf ConfirmThenCancel))
    Assert.Empty(_server.Requests)
  End Sub

  <Fact>
  Public Sub Update_MissingInstallerIsAGeneralError()
    _server.Files.Remove("/SYRINOR-2.0.0.0.msi")

    Assert.Equal(Updates.UpdateResult._GeneralError, RunFetched(New Version(1, 0, 0, 0), AddressOf ConfirmThenCancel))
  End Sub

  <Fact>
  Public Sub Update_CancelDuringDownloadAsksThenStopsIt()
    _server.DelayPath = "/SYRINOR-2.0.0.0.msi"
    Dim asked As Boolean = False
    Dim clicked As Boolean = False

    Dim result As Updates.UpdateResult = RunFetched(New Version(1, 0, 0, 0),
      Sub(f)
        If DialogAnswerer.IsMessageBox(f) Then
          asked = True
          f.DialogResult = DialogResult.Yes
        ElseIf TypeOf f Is UpdateDialog AndAlso Not clicked AndAlso CType(f, UpdateDialog).lblStatus.Text.EndsWith(".msi") Then
          clicked = True
          CType(f, UpdateDialog).cmdCancel.PerformClick()
        End If
      End Sub)

    Assert.True(asked)
    Assert.Equal(Updates.UpdateResult._Cancelled, result)
  End Sub

  Private Function ProxiedDownload(answer As Action(Of Form)) As String
    _server.ProxyUser = "alice"
    _server.ProxyPassword = "s3cret"
    Using client As New RetryingWebClient()
      ' Mono sends loopback addresses past any proxy, so the address names another host.
      client.Proxy = New WebProxy("http://127.0.0.1:" & _server.Port)
      Using answerer As New DialogAnswerer(answer)
        Return client.DownloadString(New Uri("http://updates.localhost/version.txt"))
      End Using
    End Using
  End Function

  <Fact>
  Public Sub Proxy_SignInAtThePromptIsStoredAndTheDownloadRetried()
    Dim text As String = ProxiedDownload(
      Sub(f)
        Dim prompt As CredentialPromptForm = TryCast(f, CredentialPromptForm)
        If prompt IsNot Nothing Then
          prompt.tbUser.Text = "alice"
          prompt.tbPassword.Text = "s3cret"
          prompt.btnOK.PerformClick()
        End If
      End Sub)

    Assert.Equal("2.0.0.0", text)
    Assert.NotEqual("alice", Registry.GetValue(My.Resources.CredentialsRegistryPath, My.Resources.RegUserName, Nothing))
    Assert.Equal("alice", CredentialStore.LoadCredentials().UserName)
  End Sub

  <Fact>
  Public Sub Proxy_CancelledPromptEndsWithoutRetry()
    Dim text As String = ProxiedDownload(
      Sub(f)
        If TypeOf f Is CredentialPromptForm Then CType(f, CredentialPromptForm).btnCancel.PerformClick()
      End Sub)

    Assert.Null(text)
    Assert.Equal(1, _server.Requests.Count)
    Assert.Null(CredentialStore.LoadCredentials())
  End Sub

  <Fact>
  Public Sub Download_WebErrorClearsTheStoredCredential()
    CredentialStore.SaveCredentials(New NetworkCredential("bob", "pw"))

    Using client As New RetryingWebClient()
      Assert.Null(client.DownloadString(New Uri(_server.Url("/missing.txt"))))
    End Using
    Assert.Null(CredentialStore.LoadCredentials())
  End Sub

  <Fact>
  Public Sub ToolTip_WrapsLongTextIntoIndentedLines()
    Dim separator As String = StringTable.Localize(-823442533)
    Dim words As String() = Enumerable.Repeat("word", 12).ToArray()

    Using label As New Label(), tip As New FadingToolTip(300, 1)
      tip.SetWrappedText(label, "Title", String.Join(separator, words))
      Dim lines As String() = tip.GetToolTip(label).Split({StringTable.Localize(-823442541)}, StringSplitOptions.None)

      ' Each line starts with the indent, StrDup's copies of the separator's first character.
      Assert.True(lines.Length > 1)
      Assert.All(lines, Sub(l) Assert.StartsWith(StrDup(1, separator) & "word", l))
      Assert.Equal(words, String.Join(separator, lines.Select(Function(l) l.Substring(1))).Split({separator}, StringSplitOptions.None))
    End Using
  End Sub
End Class
