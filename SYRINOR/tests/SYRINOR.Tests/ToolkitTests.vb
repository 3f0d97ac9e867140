Imports SYRINOR

Public Class ToolkitTests

    <Fact>
    Public Sub VersionFromStringTakesOnlyFourNumbers()
        Assert.Equal(New Version(1, 2, 3, 4), Toolkit.VersionFromString("1.2.3.4"))
        ' Three parts, or a part that is not a number: the default, or Nothing without it.
        Assert.Equal(New Version(0, 0, 0, 0), Toolkit.VersionFromString("1.2.3"))
        Assert.Null(Toolkit.VersionFromString("1.2.x.4", False))
    End Sub

    <Fact>
    Public Sub MonthBoundsFollowTheCalendar()
        Assert.Equal(#2/1/2024#, Toolkit.GetFirstDayOfMonth(2, 2024))
        Assert.Equal(#2/29/2024#, Toolkit.GetLastDayOfMonth(2, 2024))
        Assert.Equal(#2/28/2023#, Toolkit.GetLastDayOfMonth(2, 2023))
    End Sub

    <Fact>
    Public Sub Md5HashOfAFileAndItsCheck()
        Dim strFile As String = Path.GetTempFileName()
        File.WriteAllText(strFile, "abc")
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", Toolkit.Md5Hash(strFile))
        Assert.True(Toolkit.Md5HashValid(strFile, "900150983cd24fb0d6963f7d28e17f72"))
        Assert.False(Toolkit.Md5HashValid(strFile, "900150983CD24FB0D6963F7D28E17F72"))
        File.Delete(strFile)
        Assert.Null(Toolkit.Md5Hash(strFile))
    End Sub

    <Fact>
    Public Sub EncryptedTextDecryptsForTheSameUser()
        Dim strEncrypted As String = Toolkit.StrEncryptStr("secret")
        Assert.NotEqual("secret", strEncrypted)
        Assert.Equal("secret", Toolkit.StrDecryptStr(strEncrypted))
        Assert.Null(Toolkit.StrDecryptStr("not base64!"))
    End Sub

    <Fact>
    Public Sub ProxyCredentialsAreSavedLoadedAndDeleted()
        Toolkit.SaveProxyNetworkCredential(New System.Net.NetworkCredential("user", "pass", "dom"))
        Assert.NotEqual("user", Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\SYRINOR", "LPD1", Nothing))
        Dim ncProxy As System.Net.NetworkCredential = Toolkit.LoadProxyNetworkCredential()
        Assert.Equal({"user", "pass", "dom"}, {ncProxy.UserName, ncProxy.Password, ncProxy.Domain})
        Toolkit.DeleteProxyNetworkCredential()
        Assert.Null(Toolkit.LoadProxyNetworkCredential())
    End Sub

End Class
