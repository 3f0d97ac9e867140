' Finds each add-in file listed in AddInFiles in the install directory and can first rewrite a
' placeholder text in it to the real folder. It then registers the file under HKEY_CURRENT_USER
' for each version in RegistryChecker.AddInOfficeVersions that lacks a registration. RegisterAddIn
' and IsAddInRegistered both build their keys from GetAddInBasePath. RemoveRegistryKeys deletes
' the add-in sub keys under that base, and under a second root per version, through
' RegistryCleaner.DeleteKeyIfExists.
Imports Microsoft.Win32
Imports System.IO

Friend NotInheritable Partial Class RegistryConfigurator

#Region " Methods "

    ''' <summary>
    ''' Patches the installed add-in files and registers them for each Office version.
    ''' </summary>
    Friend Shared Sub PatchInstalledFiles(ByVal iPatch As Boolean)

        Dim fFound As Boolean
        Dim fLocal As Boolean = False
        Dim FilePath As String
        Dim InstallDir As String
        Dim Contents As String
        Dim Entry As KeyValuePair(Of String, String)
        Dim Version As Integer

        Try
            ' fLocal is False, so InstallDir always comes from Folders.GetInstallDirectory.
            InstallDir = If(fLocal, StringTable.cTxt(1478109165), Folders.GetInstallDirectory(Folders.DirectoryType.Install))

            For Each Entry In AddInFiles

                fFound = False
                FilePath = Path.Combine(InstallDir, Entry.Key)

                If File.Exists(FilePath) Then
                    fFound = True

                    If iPatch Then
                        Contents = File.ReadAllText(FilePath)
                        ' Every occurrence of the placeholder becomes the install folder.
                        ' File.WriteAllText stores the result as UTF-8 without a byte order mark.
                        Contents = Contents.Replace(StringTable.cTxt(1478108931), InstallDir)
                        File.WriteAllText(FilePath, Contents)
                    End If
                End If

                ' When patching with RegistryChecker.IsFlagEnabled() True, the file is patched but
                ' not registered. Without patching the flag has no effect.
                If iPatch AndAlso RegistryChecker.IsFlagEnabled() Then
                    fFound = False
                End If

                If fFound Then
                    For Each Version In RegistryChecker.AddInOfficeVersions
                        ' Only versions without the add-in's key get a registration, so repeated
                        ' runs leave existing entries as they are.
                        If Not IsAddInRegistered(Entry.Value, Version) Then
                            RegisterAddIn(FilePath, Entry.Value, Version)
                        End If
                    Next
                End If

            Next

        Catch ex As Exception
            ' An error ends the loop, so later entries are neither patched nor registered.
            Trace.WriteLine(StringTable.cTxt(1478108974) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Removes the add-in registrations of every Office version.
    ''' </summary>
    Friend Shared Sub RemoveRegistryKeys()

        Dim KeyPath As String
        Dim Version As Integer
        Dim Pass As Integer
        Dim Entry As KeyValuePair(Of String, String)

        For Each Version In RegistryChecker.AddInOfficeVersions

            For Pass = 1 To 2

                If Pass = 1 Then
                    KeyPath = StringTable.cTxt(1478108197) & Version.ToString & StringTable.cTxt(1478109021)
                Else
                    KeyPath = StringTable.cTxt(1478108284) & Version.ToString & StringTable.cTxt(1478109021)
                End If

                For Each Entry In AddInFiles
                    ' Both sub key forms are tried for each add-in. DeleteKeyIfExists returns
                    ' False for a missing key without throwing, so clearing a version that was
                    ' never registered does no harm.
                    RegistryCleaner.DeleteKeyIfExists(Registry.CurrentUser, KeyPath & StringTable.cTxt(1478109031) & Entry.Value)
                    RegistryCleaner.DeleteKeyIfExists(Registry.CurrentUser, KeyPath & StringTable.cTxt(1478109047) & Entry.Value)
                Next

            Next

        Next

        Trace.WriteLine(StringTable.cTxt(1478105217))

    End Sub

    ''' <summary>
    ''' The add-in files in the install folder (Key, the file name) with the add-in name each is
    ''' registered under (Value): the toolkit's add-in file.
    ''' </summary>
    Private Shared ReadOnly AddInFiles As New Dictionary(Of String, String) From { _
        {SharedConstant.syrinorBestPracticeModellingXLAShortFileNameStr, SharedConstant.syrinorBestPracticeModellingShortTitleStr}}

    ''' <summary>
    ''' Key of the Office version's add-ins below HKEY_CURRENT_USER, the first of the two roots that
    ''' RemoveRegistryKeys clears.
    ''' </summary>
    Private Shared Function GetAddInBasePath(ByVal iVersion As Integer) As String
        ' Same base as the first pass in RemoveRegistryKeys, so the keys RegisterAddIn writes here
        ' fall within what that method deletes.
        Return StringTable.cTxt(1478108197) & iVersion.ToString & StringTable.cTxt(1478109021)
    End Function

    Private Shared Sub RegisterAddIn(ByVal iManifestPath As String, ByVal iAddInName As String, ByVal iVersion As Integer)

        Try
            Dim AddInKey As RegistryKey
            Dim BasePath As String = GetAddInBasePath(iVersion)

            ' CreateSubKey also opens an existing key, and the two SetValue calls overwrite any
            ' values with the same names.
            AddInKey = Registry.CurrentUser.CreateSubKey(BasePath & StringTable.cTxt(1478109047) & iAddInName, RegistryKeyPermissionCheck.ReadWriteSubTree)

            If Not (AddInKey Is Nothing) Then
                ' Stores a fixed text and the full path of the add-in file, both as string values.
                AddInKey.SetValue(StringTable.cTxt(1478105277), StringTable.cTxt(1478105295), RegistryValueKind.String)
                AddInKey.SetValue(StringTable.cTxt(1478105286), iManifestPath, RegistryValueKind.String)
                AddInKey.Close()

                Trace.WriteLine(StringTable.cTxt(1478105297) & iAddInName)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.Message)
        End Try

    End Sub

    Private Shared Function IsAddInRegistered(ByVal iAddInName As String, ByVal iVersion As Integer) As Boolean

        Dim fExists As Boolean = False

        Try
            Dim AddInKey As RegistryKey
            Dim BaseKey As RegistryKey = Registry.CurrentUser.OpenSubKey(GetAddInBasePath(iVersion), False)

            If Not (BaseKey Is Nothing) Then
                ' Both opens are read-only. The result is True only when the sub key named by
                ' StringTable.cTxt(1478105103) plus the add-in name exists; a missing base key or
                ' any error gives False.
                AddInKey = BaseKey.OpenSubKey(StringTable.cTxt(1478105103) & iAddInName, False)

                If Not (AddInKey Is Nothing) Then
                    fExists = True
                    AddInKey.Close()
                End If

                BaseKey.Close()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.Message)
        End Try

        Return fExists

    End Function

#End Region

End Class
