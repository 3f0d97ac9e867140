Imports SYRINOR

Public Class FoldersTests

    <Fact>
    Public Sub InstallDirectoryNeedsTheAddInFile()
        Dim strInstall As String = Path.Combine(Path.GetTempPath(), "syrinor-install-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strInstall)
        ' The last of the four candidate keys: a folder read there without the file must not be taken.
        ' The three keys tried before it are emptied for the test and put back after it.
        Dim astrKeys As String() = {"HKEY_CURRENT_USER\Software\SYRINOR", "HKEY_CURRENT_USER\Software\Wow6432Node\SYRINOR", "HKEY_LOCAL_MACHINE\Software\SYRINOR", "HKEY_LOCAL_MACHINE\Software\Wow6432Node\SYRINOR"}
        Dim aoSaved As Object() = Array.ConvertAll(astrKeys, Function(k) Microsoft.Win32.Registry.GetValue(k, "InstallDir", ""))
        For j As Integer = 0 To 2
            Microsoft.Win32.Registry.SetValue(astrKeys(j), "InstallDir", "")
        Next
        Microsoft.Win32.Registry.SetValue(astrKeys(3), "InstallDir", strInstall & "\")
        Try
            ' Without the add-in file no candidate is accepted, so the lookup fails.
            Assert.Throws(Of Exception)(Function() Folders.GetInstallDirectory(Folders.DirectoryType.Install))
            File.WriteAllText(Path.Combine(strInstall, "SYRINOR.xlam"), "")
            ' Forward slashes are turned into the backslashes that the suffixes use.
            Dim strExpected As String = strInstall.Replace("/"c, "\"c)
            Assert.Equal(strExpected, Folders.GetInstallDirectory(Folders.DirectoryType.Install))
            Assert.Equal(strExpected & "\Common\Settings", Folders.GetInstallDirectory(Folders.DirectoryType.CommonSettings))
        Finally
            For j As Integer = 0 To 3
                Microsoft.Win32.Registry.SetValue(astrKeys(j), "InstallDir", If(aoSaved(j), ""))
            Next
            Directory.Delete(strInstall, True)
        End Try
    End Sub

    <Fact>
    Public Sub LicensingFolderListHasTheCurrentFolderThenFourLegacyOnes()
        ' The remote-session check goes through user32 (the native stand-in here); it must not throw.
        Dim fRemote As Boolean = Toolkit.FCitrixOrTerminalServices()
        Dim lstDirs As List(Of String) = Folders.HistoricLicensingDataDirs()
        Dim strBase As String = Environment.GetFolderPath(If(fRemote, Environment.SpecialFolder.ApplicationData, Environment.SpecialFolder.CommonApplicationData))
        Assert.Equal(5, lstDirs.Count)
        Assert.Equal(Path.Combine(strBase, "SYRINOR", "Licensing", If(fRemote, Environment.UserName, "")), lstDirs(0))
        Assert.EndsWith("6.0\Licensing", lstDirs(4).TrimEnd(Path.DirectorySeparatorChar))
    End Sub

End Class
