' Resolves every file-system location the add-in uses, and offers two helpers that create folders
' and empty files. The install root comes from the first of four registry InstallDir values whose
' folder holds the add-in file. That root is cached in a shared field, and each
' GetInstallDirectory result is the root plus a fixed suffix chosen by DirectoryType. Per-user
' paths are built by nesting Path.Combine calls under the roaming application-data folder, the
' Documents folder or the temp folder, so each function returns its parent's result plus one
' constant segment. The path functions create nothing on disk; callers that need a folder to exist
' can use CreateFolderEx.
Option Explicit On
Option Infer Off
Option Strict On

''' <summary>
''' All members are Shared; the class keeps no instance state, only the cached install root.
''' </summary>
Friend Class Folders

#Region "Private Constants"
    ''' <summary>
    ''' Leaf folder names. Each path function appends one of these with Path.Combine, so changing a
    ''' value moves that folder for every function that builds on it.
    ''' </summary>
    Const _strSettingsDir As String = "Settings"
    Const _strConfigurationDir As String = "Configuration"
    Const _strLogosDir As String = "Logos"
    Const _strLogsDir As String = "Logs"
    Const _strHistoryDir As String = "History"
    Const _strPromptsDir As String = "Prompts"
    Const _strWorkDir As String = "Work"
    Const _strTempDir As String = "Temp"
    Const _strSyrinorTempDir As String = "SYRINORTemp"
    Const _strRecoveryDir As String = "Recovery"
    Const _strRecoveredFilesDir As String = "RecoveredFiles"
    Const _strLicensingDir As String = "Licensing"
    Const _strBackupDir As String = "Backup"
    Const _strToolboxDir As String = "syrinorToolbox"
    Const _strModulesDir As String = "syrinorModules"
    Const _strDownloadsDir As String = "Downloads"
    Const _strUpdatesDir As String = "Updates"

    ''' <summary>
    ''' Subfolder names under the Documents root. The *DirectoryName functions return them bare, and
    ''' the matching MyDocuments* functions combine them with that root.
    ''' </summary>
    Const _strModulesMyDocumentsProjectsDir As String = "Projects"
    Const _strModulesMyDocumentsModulesDir As String = "Modules"
    Const _strModulesMyDocumentsModuleSuitesDir As String = "ModuleSuites"
    Const _strModulesMyDocumentsModuleAreasLibrariesDir As String = "ModuleAreasLibraries"
    Const _strModulesMyDocumentsModuleLinksLibrariesDir As String = "ModuleLinksLibraries"

#End Region

#Region "Friend directory APIs"

#Region "SYRINOR InstallDir functions and enums"

    ''' <summary>
    ''' Cached install root, without a trailing backslash. Empty means not yet found, so a failed
    ''' lookup is not remembered and the next call searches the registry again.
    ''' </summary>
    Private Shared _vstrInstallDir As String = String.Empty

    ''' <summary>
    ''' Reads InstallDir from the current-user key, its Wow6432Node twin, the local-machine key and
    ''' its twin, in that order, and keeps the first value whose folder contains the add-in file
    ''' named in SharedConstant.
    ''' </summary>
    Private Shared Function _InstallDirectory() As String

        If String.IsNullOrEmpty(_vstrInstallDir) Then

            Try

                ' The loop index only picks which key to read. The order sets precedence, so a
                ' per-user install wins over a machine-wide one.
                For j_VintIndex As Integer = 1 To 4
                    Select Case j_VintIndex
                        Case 1
                            ' A missing key or value gives no string, which the existence check
                            ' below rejects like an empty one.
                            _vstrInstallDir = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\SYRINOR", "InstallDir", Nothing))
                        Case 2
                            _vstrInstallDir = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Wow6432Node\SYRINOR", "InstallDir", Nothing))
                        Case 3
                            _vstrInstallDir = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\SYRINOR", "InstallDir", Nothing))
                        Case Else
                            _vstrInstallDir = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Wow6432Node\SYRINOR", "InstallDir", Nothing))
                    End Select
                    ' A candidate path is accepted only if the add-in file exists in it. If no
                    ' key passes, the result is empty, and GetInstallDirectory throws.
                    If (Not String.IsNullOrEmpty(_vstrInstallDir) AndAlso System.IO.File.Exists(IO.Path.Combine(_vstrInstallDir, SharedConstant.syrinorBestPracticeModellingXLAShortFileNameStr))) Then
                        Exit For
                    End If
                    ' Clearing here keeps a rejected candidate out of the cache when the loop ends
                    ' without a match.
                    _vstrInstallDir = String.Empty
                Next

            Catch ex_Reg As Exception
                ' Any exception stops the search at once, so later keys are not tried, and the
                ' empty cache makes the next call start over.
                Trace.WriteLine("[E]: Could not determine InstallDir from Registry.")
                _vstrInstallDir = String.Empty
            End Try

            ' Trailing backslashes are trimmed because GetInstallDirectory appends suffixes that
            ' already start with one; a root of C:\App\ would otherwise give C:\App\\System.
            If (Not String.IsNullOrEmpty(_vstrInstallDir)) AndAlso _vstrInstallDir.EndsWith("\") Then _vstrInstallDir = _vstrInstallDir.TrimEnd("\"c)

        End If

        Return _vstrInstallDir

    End Function

    ''' <summary>
    ''' Values are explicit. GetInstallDirectory maps each member to a suffix, and any other integer
    ''' cast to this type reaches its Case Else and throws.
    ''' </summary>
    Friend Enum DirectoryType
        Install = 0
        System = 1
        Common = 2
        CommonSettings = 3
        CommonSettingsPreviews = 4
        CommonIntroModels = 5
        syrinorToolbox = 6
        syrinorToolboxDashboardExamples = 7
        syrinorToolboxLogos = 8
        syrinorToolboxTraining = 9
        syrinorToolboxHelp = 10
        syrinorModules = 11
        syrinorModulesInBuiltModules = 12
        syrinorModulesGettingStarted = 13
        syrinorModulesSpotlight = 14
    End Enum

    ''' <summary>
    ''' Returns an absolute folder path under the install root. Nothing on disk is checked beyond
    ''' the add-in file test made while finding the root.
    ''' </summary>
    Friend Shared Function GetInstallDirectory(ByVal nDirectoryType As DirectoryType) As String

        Dim vstrDir As String

        vstrDir = _InstallDirectory()

        If (Not String.IsNullOrEmpty(vstrDir)) Then

            ' Forward slashes from the registry value are normalized so the backslash suffixes
            ' below give one consistent separator.
            vstrDir = vstrDir.Replace("/"c, "\"c)

            Select Case nDirectoryType
                ' Install adds no suffix and returns the root itself.
                Case DirectoryType.Install
                Case DirectoryType.System
                    vstrDir &= "\System"
                Case DirectoryType.Common
                    vstrDir &= "\Common"
                Case DirectoryType.CommonSettings
                    vstrDir &= "\Common\Settings"
                Case DirectoryType.CommonSettingsPreviews
                    ' For example, a root of D:\Tools gives D:\Tools\Common\Settings\Previews.
                    vstrDir &= "\Common\Settings\Previews"
                Case DirectoryType.CommonIntroModels
                    vstrDir &= "\Common\IntroModels"
                Case DirectoryType.syrinorToolbox
                    vstrDir &= "\syrinorToolbox"
                Case DirectoryType.syrinorToolboxDashboardExamples
                    vstrDir &= "\syrinorToolbox\DashboardExamples"
                Case DirectoryType.syrinorToolboxLogos
                    vstrDir &= "\syrinorToolbox\Logos"
                Case DirectoryType.syrinorToolboxTraining
                    vstrDir &= "\syrinorToolbox\Training"
                Case DirectoryType.syrinorToolboxHelp
                    vstrDir &= "\syrinorToolbox\Help"
                Case DirectoryType.syrinorModules
                    vstrDir &= "\syrinorModules"
                Case DirectoryType.syrinorModulesInBuiltModules
                    vstrDir &= "\syrinorModules\InBuiltModules"
                Case DirectoryType.syrinorModulesGettingStarted
                    vstrDir &= "\syrinorModules\GettingStarted"
                Case DirectoryType.syrinorModulesSpotlight
                    vstrDir &= "\syrinorModules\Spotlight"
                Case Else
                    ' Clearing the path sends an unmapped type into the throw below.
                    vstrDir = Nothing
            End Select
        End If
        ' An empty value reaches this point both for an unknown type and for a root that could not
        ' be found, so callers get the same exception in either case.
        If (String.IsNullOrEmpty(vstrDir)) Then
            Trace.WriteLine("[E]: Missing mapping for DirectoryType!")
            Throw New Exception("Missing mapping for DirectoryType!")
        End If

        Return vstrDir

    End Function


#End Region

#End Region

#Region "Private directory APIs"

    ''' <summary>
    ''' Per-user root under the roaming application-data folder. Settings, Logs and the licensing
    ''' folder all hang off this root; the working, temp and downloads paths do not.
    ''' </summary>
    Private Shared Function _GetUserSpecificDirectory() As String

        Return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SYRINOR")

    End Function

#End Region

#Region "Friend directory APIs"

    ''' <summary>
    ''' The ShortName functions return only the bare segment, for callers that build or match the
    ''' path themselves.
    ''' </summary>
    Friend Shared Function ModulesDirectoryShortName() As String
        Return _strModulesDir
    End Function

    Friend Shared Function HistoryDirectoryShortName() As String
        Return _strHistoryDir
    End Function

    Friend Shared Function PromptsDirectoryShortName() As String
        Return _strPromptsDir
    End Function

    Friend Shared Function CurrentUserSettingsDirectory() As String
        ' Settings folder; the logos, configuration, toolbox and modules settings folders below
        ' all nest inside it.
        Return System.IO.Path.Combine(_GetUserSpecificDirectory(), _strSettingsDir)
    End Function

    Friend Shared Function CurrentUserSettingsLogosDirectory() As String
        Return System.IO.Path.Combine(CurrentUserSettingsDirectory(), _strLogosDir)
    End Function

    Friend Shared Function CurrentUserSettingsConfigurationDirectory() As String
        Return System.IO.Path.Combine(CurrentUserSettingsDirectory(), _strConfigurationDir)
    End Function

    Friend Shared Function CurrentUserSettingsToolboxDirectory() As String
        Return System.IO.Path.Combine(CurrentUserSettingsDirectory(), _strToolboxDir)
    End Function

    Friend Shared Function CurrentUserSettingsToolboxConfigurationDirectory() As String
        Return System.IO.Path.Combine(CurrentUserSettingsToolboxDirectory(), _strConfigurationDir)
    End Function

    Friend Shared Function CurrentUserSettingsModulesDirectory() As String
        Return System.IO.Path.Combine(CurrentUserSettingsDirectory(), _strModulesDir)
    End Function

    Friend Shared Function CurrentUserSettingsModulesConfigurationDirectory() As String
        Return System.IO.Path.Combine(CurrentUserSettingsModulesDirectory(), _strConfigurationDir)
    End Function

    Friend Shared Function CurrentUserSettingsModulesHistoryDirectory() As String
        Return System.IO.Path.Combine(CurrentUserSettingsModulesDirectory(), _strHistoryDir)
    End Function

    Friend Shared Function CurrentUserSettingsModulesHistoryDownloadsDirectory() As String
        ' The deepest settings path: Settings, syrinorModules, History and Downloads, four levels
        ' below the per-user root.
        Return System.IO.Path.Combine(CurrentUserSettingsModulesHistoryDirectory(), _strDownloadsDir)
    End Function

    Friend Shared Function CurrentUserSettingsModulesPromptsDirectory() As String
        Return System.IO.Path.Combine(CurrentUserSettingsModulesDirectory(), _strPromptsDir)
    End Function

    Friend Shared Function CurrentUserSettingsModulesTempDirectory() As String
        Return System.IO.Path.Combine(CurrentUserSettingsModulesDirectory(), _strTempDir)
    End Function

    Friend Shared Function CurrentUserSettingsModulesDownloadsDirectory() As String
        Return System.IO.Path.Combine(CurrentUserSettingsModulesDirectory(), _strDownloadsDir)
    End Function

    ''' <summary>
    ''' Bare name of the Work subfolder that CurrentUserDefaultModulesWorkingDirectory appends by
    ''' default.
    ''' </summary>
    Friend Shared Function ModulesWorkingDirectoryWorkSubDirectoryName() As String
        Return _strWorkDir
    End Function

    ''' <summary>
    ''' The working directory lives under the temp folder, not under application data. Passing False
    ''' returns the temp folder itself, so callers can add their own subfolder.
    ''' </summary>
    Friend Shared Function CurrentUserDefaultModulesWorkingDirectory(Optional ByVal fIncludeWorkSubdirectory As Boolean = True) As String
        If fIncludeWorkSubdirectory Then
            Return System.IO.Path.Combine(UserTempFolder(), _strWorkDir)
        Else
            Return UserTempFolder()
        End If
    End Function

    ''' <summary>
    ''' Logs sit beside Settings, directly under the per-user root.
    ''' </summary>
    Friend Shared Function CurrentUserLogsDirectory() As String
        Return System.IO.Path.Combine(_GetUserSpecificDirectory(), _strLogsDir)
    End Function

    Friend Shared Function ProjectsDirectoryName() As String
        Return _strModulesMyDocumentsProjectsDir
    End Function

    Friend Shared Function ModulesDirectoryName() As String
        Return _strModulesMyDocumentsModulesDir
    End Function

    Friend Shared Function ModuleSuitesDirectoryName() As String
        Return _strModulesMyDocumentsModuleSuitesDir
    End Function

    Friend Shared Function ModuleAreasLibrariesDirectoryName() As String
        Return _strModulesMyDocumentsModuleAreasLibrariesDir
    End Function

    Friend Shared Function ModuleLinksLibrariesDirectoryName() As String
        Return _strModulesMyDocumentsModuleLinksLibrariesDir
    End Function

    ''' <summary>
    ''' Root for user content in Documents, kept apart from the application-data settings tree.
    ''' </summary>
    Friend Shared Function MyDocumentsSYRINORDirectory() As String
        Return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "SYRINOR")
    End Function

    Friend Shared Function MyDocumentsSYRINORProjectsDirectory() As String
        Return System.IO.Path.Combine(MyDocumentsSYRINORDirectory(), ProjectsDirectoryName())
    End Function

    Friend Shared Function MyDocumentsSYRINORModulesDirectory() As String
        Return System.IO.Path.Combine(MyDocumentsSYRINORDirectory(), ModulesDirectoryName())
    End Function

    Friend Shared Function MyDocumentsSYRINORModuleSuitesDirectory() As String
        Return System.IO.Path.Combine(MyDocumentsSYRINORDirectory(), ModuleSuitesDirectoryName())
    End Function

    Friend Shared Function MyDocumentsSYRINORModuleAreasLibrariesDirectory() As String
        Return System.IO.Path.Combine(MyDocumentsSYRINORDirectory(), ModuleAreasLibrariesDirectoryName())
    End Function

    Friend Shared Function MyDocumentsSYRINORModuleLinksLibrariesDirectory() As String
        Return System.IO.Path.Combine(MyDocumentsSYRINORDirectory(), ModuleLinksLibrariesDirectoryName())
    End Function

    Friend Shared Function UserTempFolder() As String
        ' GetTempPath already ends in a separator, and Path.Combine adds no second one, so the
        ' folder name follows a single separator.
        Return IO.Path.Combine(System.IO.Path.GetTempPath(), _strSyrinorTempDir)
    End Function

    Friend Shared Function UserRecoveryFolder() As String
        ' Recovery and RecoveredFiles are sibling folders directly under the temp folder.
        Return IO.Path.Combine(UserTempFolder(), _strRecoveryDir)
    End Function

    Friend Shared Function UserRecoveredFilesFolder() As String
        Return IO.Path.Combine(UserTempFolder(), _strRecoveredFilesDir)
    End Function

    ''' <summary>
    ''' Builds the same per-user root as _GetUserSpecificDirectory, then appends Licensing. Outside
    ''' a remote session this differs from the first entry of HistoricLicensingDataDirs, which
    ''' points at machine-wide data.
    ''' </summary>
    Friend Shared Function LicensingDataDirectory() As String
        Dim strAppDataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Dim strLicensingDirPath As String = System.IO.Path.Combine(strAppDataFolder, "SYRINOR")

        strLicensingDirPath = System.IO.Path.Combine(strLicensingDirPath, _strLicensingDir)
        Return strLicensingDirPath
    End Function

    Friend Shared Function LicensingDataBackupDirectory() As String
        ' Backup is nested inside the licensing folder, so removing that folder removes the
        ' backups as well.
        Return System.IO.Path.Combine(LicensingDataDirectory(), _strBackupDir)
    End Function

    ''' <summary>
    ''' Returns candidate licensing folders, newest first: the current location, then four older
    ''' version folders under roaming application data.
    ''' </summary>
    Friend Shared Function HistoricLicensingDataDirs() As List(Of String)

        Dim vlistDirectories As New List(Of String)()
        Try

            Dim strBaseFolder As String
            Dim strProductVersion As String
            Dim strLicensingDirPath As String
            Dim strUserName As String

            ' In a remote session the current location is per-user and gets a user-name subfolder;
            ' otherwise it is the machine-wide data folder with no subfolder.
            If (Toolkit.FCitrixOrTerminalServices()) Then
                strUserName = Environment.UserName
                strBaseFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Else
                strUserName = String.Empty
                strBaseFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            End If

            '  Current version is always first in the list.
            strLicensingDirPath = System.IO.Path.Combine(strBaseFolder, "SYRINOR")
            strLicensingDirPath = System.IO.Path.Combine(strLicensingDirPath, _strLicensingDir)
            ' Combining with an empty user name returns the path unchanged, so outside a remote
            ' session no extra segment is added.
            strLicensingDirPath = System.IO.Path.Combine(strLicensingDirPath, strUserName)

            vlistDirectories.Add(strLicensingDirPath)

            ' Older locations always use roaming application data, whatever the session type; only
            ' the user-name suffix still follows the session check.
            strBaseFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

            For j_VintIndex As Integer = 1 To 4

                Select Case j_VintIndex
                    Case 1
                        strProductVersion = "7.0"
                    Case 2
                        strProductVersion = "6.3"
                    Case 3
                        strProductVersion = "6.1"
                    Case Else
                        strProductVersion = "6.0"
                End Select

                ' The relative part contains backslashes, so the first pass yields the base folder
                ' plus three levels ending in 7.0\Licensing.
                strLicensingDirPath = System.IO.Path.Combine(strBaseFolder, "Best Practice Modelling\" & strProductVersion & "\Licensing")
                strLicensingDirPath = System.IO.Path.Combine(strLicensingDirPath, strUserName)

                vlistDirectories.Add(strLicensingDirPath)

            Next

        Catch ex_General As Exception
            ' On any exception the list built so far is returned, so callers may receive fewer
            ' than five entries, or none.
            Trace.WriteLine("Exception thrown in HistoricLicensingDataDirs - message = '" & ex_General.Message & "'.")
        End Try

        Return vlistDirectories

    End Function

    ''' <summary>
    ''' Guesses the Downloads folder as a sibling of the Desktop folder, so a desktop at P\Desktop
    ''' gives P\Downloads. It returns an empty string unless that folder exists.
    ''' </summary>
    Friend Shared Function CurrentUserDownloadsDirectory() As String

        Dim strDownloadsFolder As String = String.Empty

        Try
            Dim strDesktopFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

            If System.IO.Directory.Exists(strDesktopFolder) Then
                Dim dirDesktopFolder As System.IO.DirectoryInfo
                dirDesktopFolder = New System.IO.DirectoryInfo(strDesktopFolder)

                ' Parent is Nothing when the desktop is a drive root; the resulting exception is
                ' caught and yields the empty result.
                strDownloadsFolder = System.IO.Path.Combine(dirDesktopFolder.Parent.FullName, _strDownloadsDir)

                If Not System.IO.Directory.Exists(strDownloadsFolder) Then
                    strDownloadsFolder = String.Empty
                End If
            End If


        Catch ex As Exception
            strDownloadsFolder = String.Empty
        End Try

        Return strDownloadsFolder

    End Function

    ''' <summary>
    ''' Updates go under the temp folder, beside the working and recovery folders.
    ''' </summary>
    Friend Shared Function UpdatesDirectory() As String

        Return System.IO.Path.Combine(UserTempFolder(), _strUpdatesDir)

    End Function

    ''' <summary>
    ''' Returns True when the folder already exists or becomes visible after creation. It returns
    ''' False for an empty path, a failed create, or a folder still not visible when waiting ends or
    ''' is skipped.
    ''' </summary>
    Friend Shared Function CreateFolderEx(strDirectoryPath As String,
                                          Optional fWaitUntilDetected As Boolean = True,
                                          Optional cmsWaitTimeLimitMilliseconds As Integer = 1000) As Boolean

        '  This is to fix errors on terminal server.
        Dim fCreated As Boolean = False

        Dim vintWaitTimeSoFar As Integer

        If Not String.IsNullOrEmpty(strDirectoryPath) Then
            Try

                ' An existing folder counts as success without any create call.
                If Not IO.Directory.Exists(strDirectoryPath) Then
                    IO.Directory.CreateDirectory(strDirectoryPath)
                    ' The recheck covers a create call that returns before the folder can be seen.
                    If IO.Directory.Exists(strDirectoryPath) Then
                        '  Created faster than expected.
                        fCreated = True
                    ElseIf fWaitUntilDetected Then
                        '  Give it time.
                        vintWaitTimeSoFar = 0
                        ' Polls every 100 ms until the folder appears or the elapsed total reaches
                        ' the limit. A limit of 250 gives polls at 100, 200 and 300 ms, and a
                        ' limit of zero or less still gives one poll.
                        Do
                            vintWaitTimeSoFar += 100
                            System.Threading.Thread.Sleep(100)
                            If IO.Directory.Exists(strDirectoryPath) Then
                                fCreated = True
                                Exit Do
                            ElseIf vintWaitTimeSoFar >= cmsWaitTimeLimitMilliseconds Then
                                '  Too long - give up.
                                Exit Do
                            End If
                        Loop
                    Else
                        '  Just carry on.

                    End If
                Else
                    fCreated = True
                End If

            Catch ex_IO As Exception
                ' The exception is only logged and turned into False, so the caller cannot tell
                ' why creation failed.
                Trace.WriteLine("Exception thrown attempting to create directory '" & strDirectoryPath & "' - message = '" & ex_IO.Message & "'.")
                fCreated = False
            End Try
        End If

        Return fCreated

    End Function

    ''' <summary>
    ''' File.Create truncates an existing file to zero length. Disposing the returned stream at once
    ''' releases the handle. A missing parent folder or denied access throws to the caller.
    ''' </summary>
    Friend Shared Sub CreateEmptyFile(strFilename As String)

        System.IO.File.Create(strFilename).Dispose()

    End Sub

#End Region

End Class
