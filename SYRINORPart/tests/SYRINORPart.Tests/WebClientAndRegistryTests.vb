''' <summary>
''' ProxyAwareWebClient with its sign-in form, CredentialStore2, and the add-in and machine-wide
''' registry jobs.
''' </summary>
Public Class WebClientAndRegistryTests

    Private Shared Function Post(ByVal proxy As SigningProxy, ByVal prompt As PromptAnswerer) As String
        Using client As New ProxyAwareWebClient()
            client.Proxy = New WebProxy(proxy.Address)
            Try
                Return client.WebPostString(New Uri("http://licence.localhost:9/post"), "a=1")
            Finally
                prompt.Dispose()
            End Try
        End Using
    End Function

    <Fact>
    Public Sub WebPostString_ProxyDemand_AsksStoresAndRetries()
        Dim proxy As New SigningProxy("web-user", "secret")
        Dim answerer As New PromptAnswerer(New NetworkCredential("web-user", "secret"))
        Assert.Equal("echo: a=1", Post(proxy, answerer))
        Assert.Equal(1, answerer.Shown)
        Assert.Equal("web-user", StoredUser())
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(StringTable.cTxt(1478111130) & "\" & StringTable.cTxt(1478129324))
            Assert.Equal("secret", CredentialStore2.DecryptString(CStr(key.GetValue(StringTable.cTxt(1478105176)))))
            Assert.NotEqual("secret", key.GetValue(StringTable.cTxt(1478105176)))
        End Using
        CredentialStore2.ClearCredentials()
    End Sub

    <Fact>
    Public Sub WebPostString_RejectedThenCancelled_ReturnsNothingAndClearsStore()
        Dim proxy As New SigningProxy("web-user", "secret")
        Dim answerer As New PromptAnswerer(New NetworkCredential("web-user", "wrong"), Nothing)
        Assert.Null(Post(proxy, answerer))
        Assert.Equal(2, answerer.Shown)
        Assert.Null(StoredUser())
    End Sub

    <Fact>
    Public Sub PatchInstalledFiles_ReplacesMarkerAndRegisters_RemoveRegistryKeysUndoes()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "SYRINORPart.Tests.addins")
        Directory.CreateDirectory(folder)
        Dim addIn As String = Path.Combine(folder, "SYRINOR.xlam")
        File.WriteAllText(addIn, "a=" & StringTable.cTxt(1478108931) & ";b=" & StringTable.cTxt(1478108931))
        Dim previous As Object = Registry.GetValue("HKEY_CURRENT_USER\Software\SYRINOR", "InstallDir", Nothing)
        Registry.SetValue("HKEY_CURRENT_USER\Software\SYRINOR", "InstallDir", folder)
        ' The toolkit's folder lookup writes the folder with backslashes.
        Dim installDir As String = folder.Replace("/"c, "\"c)
        Dim keyOf = Function(version As Integer) StringTable.cTxt(1478108197) & version & StringTable.cTxt(1478109021) & StringTable.cTxt(1478109047) & "SYRINOR"

        RegistryConfigurator.PatchInstalledFiles(True)
        Assert.Equal("a=" & installDir & ";b=" & installDir, File.ReadAllText(addIn))
        For Each version As Integer In {12, 14, 15}
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(keyOf(version))
                Assert.Equal(Path.Combine(installDir, "SYRINOR.xlam"), key.GetValue(StringTable.cTxt(1478105286)))
            End Using
        Next
        RegistryConfigurator.RemoveRegistryKeys()
        For Each version As Integer In {12, 14, 15}
            Assert.Null(Registry.CurrentUser.OpenSubKey(keyOf(version)))
        Next
        If previous IsNot Nothing Then Registry.SetValue("HKEY_CURRENT_USER\Software\SYRINOR", "InstallDir", previous)
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub MachineWideItems_WrittenCheckedAndRemoved()
        Assert.True(RegistryCleaner.RestoreListedValues(True, False, False, True))
        Assert.True(RegistryCleaner.VerifyListedKeys(False, True))
        Assert.True(RegistryCleaner.DeleteListedKeys(False, False))
        Assert.False(RegistryCleaner.VerifyListedKeys(False, True))
    End Sub

    <Fact>
    Public Sub RemoveMatchingValues_DeletesOnlyBinaryValuesHoldingAMarker()
        Dim keyPath As String = StringTable.cTxt(1478108197) & "15" & StringTable.cTxt(1478108228)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(keyPath)
            key.SetValue("hit", System.Text.Encoding.Unicode.GetBytes("x-" & StringTable.cTxt(1478108563) & "!"), RegistryValueKind.Binary)
            key.SetValue("miss", New Byte() {65, 66, 67}, RegistryValueKind.Binary)
        End Using
        Dim removed As Boolean
        RegistryCleaner.RemoveMatchingValues(removed)
        Assert.True(removed)
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(keyPath)
            Assert.Equal({"miss"}, key.GetValueNames())
        End Using
        Registry.CurrentUser.DeleteSubKeyTree(keyPath)
    End Sub

End Class
