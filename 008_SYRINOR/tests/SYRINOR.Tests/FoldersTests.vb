Imports SYRINOR

Public Class FoldersTests

    <Fact>
    Public Sub InstallDirectoryNeedsTheAddInFile()
        Dim strInstall As String = Path.Combine(Path.GetTempPath(), "syrinor-install-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strInstall)
        ' The last of the four candidate keys: a folder read there without the file must not be taken.
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Wow6432Node\SYRINOR", "InstallDir", strInstall & "\")
        Try
            ' Without the add-in file no candidate is accepted, so the lookup fails.
            Assert.Throws(Of Exception)(Function() Folders.GetInstallDirectory(Folders.DirectoryType.Install))
            File.WriteAllText(Path.Combine(strInstall, "SYRINOR.xlam"), "")
            ' Forward slashes are turned into the backslashes that the suffixes use.
            Dim strExpected As String = strInstall.Replace("/"c, "\"c)
            Assert.Equal(strExpected, Folders.GetInstallDirectory(Folders.DirectoryType.Install))
            Assert.Equal(strExpected & "\Common\Settings", Folders.GetInstallDirectory(Folders.DirectoryType.CommonSettings))
        Finally
            Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Wow6432Node\SYRINOR", True).DeleteValue("InstallDir", False)
            Directory.Delete(strInstall, True)
        End Try
    End Sub

    <Fact>
    Public Sub PathsAreBuiltBelowTheirRoots()
        Dim strAppData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Assert.Equal(Path.Combine(strAppData, "SYRINOR", "Settings", "syrinorModules", "History", "Downloads"), Folders.CurrentUserSettingsModulesHistoryDownloadsDirectory())
        Assert.Equal(Path.Combine(Path.GetTempPath(), "SYRINORTemp", "Work"), Folders.CurrentUserDefaultModulesWorkingDirectory())
        Assert.Equal(Path.Combine(Path.GetTempPath(), "SYRINORTemp"), Folders.CurrentUserDefaultModulesWorkingDirectory(False))
        Assert.Equal(Path.Combine(strAppData, "SYRINOR", "Licensing", "Backup"), Folders.LicensingDataBackupDirectory())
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
