Imports System.Text

''' <summary>
''' RegistryChecker's jobs against Mono's registry. Key names from the string table are its
''' placeholders.
''' </summary>
Public Class RegistryTests
  Implements IDisposable

  Private Const Office As String = "Software\Microsoft\Office"

  Public Sub Dispose() Implements IDisposable.Dispose
    RegistryChecker.RemoveRegistryEntries(False, False)
    For Each path As String In {Office, StringTable.ds(-823451226), StringTable.ds(-823451156)}
      Registry.CurrentUser.DeleteSubKeyTree(path, False)
    Next
    Registry.LocalMachine.DeleteSubKeyTree(StringTable.ds(-823451226), False)
  End Sub

  Private Shared Function Values(path As String) As String()
    Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(path)
      Return key.GetValueNames().OrderBy(Function(n) n).ToArray()
    End Using
  End Function

  <Fact>
  Public Sub Entries_ApplyVerifyReportAndRemove()
    Dim hasMissing As Boolean

    Assert.True(RegistryChecker.ApplyRegistryEntries(False, False, False, True))
    Assert.True(RegistryChecker.CleanUserRegistry(False, True))
    Assert.Equal(StringTable.ds(-823444612), RegistryChecker.CollectMissingEntries(False, False, hasMissing))
    Assert.False(hasMissing)

    Assert.True(RegistryChecker.RemoveRegistryEntries(False, False))
    Assert.False(RegistryChecker.CleanUserRegistry(False, True))
    Assert.StartsWith(StringTable.ds(-823444831), RegistryChecker.CollectMissingEntries(False, False, hasMissing))
    Assert.True(hasMissing)
  End Sub

  <Fact>
  Public Sub Entries_ReplaceTheInstallFolderToken()
    RegistryChecker.ApplyRegistryEntries(False, False, False, True)

    ' The first entry's data is the install folder token: the folder above the assembly's.
    Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(StringTable.ds(-823458432))
      Assert.Equal(IO.Directory.GetParent(IO.Path.GetDirectoryName(GetType(RegistryChecker).Assembly.Location)).FullName, key.GetValue(StringTable.ds(-823456765)))
    End Using
  End Sub

  <Fact>
  Public Sub Remove_DeletesTheAddInsExcelValuesOnly()
    Using manager As RegistryKey = Registry.CurrentUser.CreateSubKey(Office & "\15.0\Excel\Add-in Manager"),
          options As RegistryKey = Registry.CurrentUser.CreateSubKey(Office & "\15.0\Excel\Options")
      manager.SetValue("C:\AddIns\SYRINOR.xlam", "")
      manager.SetValue("C:\AddIns\Other.xlam", "")
      options.SetValue("OPEN", "/addins/syrinor.xlam")
      options.SetValue("OPEN1", "/addins/other.xlam")
      options.SetValue("Font", "SYRINOR")
    End Using

    Assert.True(RegistryChecker.RemoveRegistryEntries(False, False))

    Assert.Equal({"C:\AddIns\Other.xlam"}, Values(Office & "\15.0\Excel\Add-in Manager"))
    Assert.Equal({"Font", "OPEN1"}, Values(Office & "\15.0\Excel\Options"))
  End Sub

  <Fact>
  Public Sub BinaryValues_MarkedOnesAreDeletedElseTheStartupKey()
    Using disabled14 As RegistryKey = Registry.CurrentUser.CreateSubKey(Office & "\14.0\Excel\Resiliency\DisabledItems"),
          disabled15 As RegistryKey = Registry.CurrentUser.CreateSubKey(Office & "\15.0\Excel\Resiliency\DisabledItems")
      disabled14.SetValue("a", Encoding.ASCII.GetBytes("c:\addins\syrinor.xlam"), RegistryValueKind.Binary)
      disabled14.SetValue("b", Encoding.ASCII.GetBytes("c:\addins\other.xlam"), RegistryValueKind.Binary)
      disabled15.SetValue("c", Encoding.ASCII.GetBytes("c:\addins\other.xlam"), RegistryValueKind.Binary)
    End Using
    Registry.CurrentUser.CreateSubKey(Office & "\15.0\Excel\Resiliency\StartupItems").Close()
    Registry.CurrentUser.CreateSubKey(Office & "\14.0\Excel\Resiliency\StartupItems").Close()
    Dim hasRemoved As Boolean

    RegistryChecker.RemoveMatchingBinaryValues(hasRemoved)

    Assert.True(hasRemoved)
    Assert.Equal({"b"}, Values(Office & "\14.0\Excel\Resiliency\DisabledItems"))
    Assert.NotNull(Registry.CurrentUser.OpenSubKey(Office & "\14.0\Excel\Resiliency\StartupItems"))
    Assert.Equal({"c"}, Values(Office & "\15.0\Excel\Resiliency\DisabledItems"))
    Assert.Null(Registry.CurrentUser.OpenSubKey(Office & "\15.0\Excel\Resiliency\StartupItems"))
  End Sub

  <Fact>
  Public Sub Flag_WrittenAsOneReadsEnabled()
    RegistryChecker.SetFlagValue(True)
    Assert.True(RegistryChecker.IsFlagEnabled())

    RegistryChecker.SetFlagValue(False)
    Assert.False(RegistryChecker.IsFlagEnabled())
  End Sub

  <Fact>
  Public Sub AccessProbe_OpensTheKeyForWriting()
    ' Only a SecurityException reads as no access; a missing key reaches the caller.
    Assert.Throws(Of NullReferenceException)(Function() RegistryChecker.CheckUserRegistryAccess(True))

    Registry.CurrentUser.CreateSubKey(StringTable.ds(-823451156)).Close()
    Assert.True(RegistryChecker.CheckUserRegistryAccess(True))
  End Sub

  <Fact>
  Public Sub InstallValue_MatchesTheMachineWideEdition()
    Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(StringTable.ds(-823451226))
      key.SetValue(StringTable.ds(-823459206), RegistryChecker.GetEditionName(False))
      Assert.False(RegistryChecker.IsInstallValueMatched())

      key.SetValue(StringTable.ds(-823459206), RegistryChecker.GetEditionName(True))
      Assert.True(RegistryChecker.IsInstallValueMatched())
    End Using
  End Sub

  <Fact>
  Public Sub SuspiciousKeys_PlaceholderMarkersFindNothing()
    ' The markers are placeholders with a dash, which the letters-and-digits text never holds.
    Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(StringTable.ds(-823444666) & "15" & StringTable.ds(-823444699))
      key.SetValue("a", Encoding.ASCII.GetBytes(StringTable.ds(-823456915)), RegistryValueKind.Binary)
    End Using
    Dim found As Boolean = True

    Assert.Equal(StringTable.ds(-823444559), RegistryChecker.FindSuspiciousKeys(found))
    Assert.False(found)
    Registry.CurrentUser.DeleteSubKeyTree(StringTable.ds(-823444666) & "15" & StringTable.ds(-823444699))
  End Sub
End Class
