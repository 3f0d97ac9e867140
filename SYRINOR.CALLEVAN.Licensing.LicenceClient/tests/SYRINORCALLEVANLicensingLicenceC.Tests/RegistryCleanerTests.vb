''' <summary>
''' The HKCU jobs of RegistryCleaner on Mono's registry, with the entries of the updater's
''' RegistryChecker. Key and value names are the string table's placeholders.
''' </summary>
Public Class RegistryCleanerTests
	Implements IDisposable

	Private Const BinaryKey As String = "S-179590725910S-1795907222"
	Private Const FallbackParent As String = "S-179590725910S-1795907780"

	Public Sub Dispose() Implements IDisposable.Dispose
		RegistryCleaner.RemoveEntries(False, False)
		Registry.CurrentUser.DeleteSubKeyTree(BinaryKey, False)
		Registry.CurrentUser.DeleteSubKeyTree(FallbackParent, False)
	End Sub

	<Fact>
	Public Sub WrittenEntriesVerifyAndRemovedOnesDoNot()
		' The install folder is the folder above the one that holds the updater (beside this tool).
		Dim install As String = Directory.GetParent(Path.GetDirectoryName(GetType(RegistryCleaner).Assembly.Location)).FullName

		Assert.True(RegistryCleaner.WriteEntries(True, False, False, True))
		Assert.True(RegistryCleaner.VerifyEntries(False, True))
		Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("S-823458432")
			Assert.Equal(install, key.GetValue("S-823456765"))
		End Using
		Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("S-823459283")
			Assert.Equal(3, key.GetValue("S-823459196"))
		End Using
		' An entry with no value name only creates its key.
		Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("S-823452646")
			Assert.Equal(0, key.ValueCount)
		End Using

		Assert.True(RegistryCleaner.RemoveEntries(False, False))
		Assert.Null(Registry.CurrentUser.OpenSubKey("S-823458432"))
		Assert.False(RegistryCleaner.VerifyEntries(False, True))
	End Sub

	<Fact>
	Public Sub OneMissingKeyOrValueOfAnotherKindFailsVerify()
		RegistryCleaner.WriteEntries(False, False, False, True)
		Registry.CurrentUser.DeleteSubKeyTree("S-823452646")
		Assert.False(RegistryCleaner.VerifyEntries(False, True))

		RegistryCleaner.WriteEntries(False, False, False, True)
		Registry.SetValue("HKEY_CURRENT_USER\S-823459283", "S-823459196", "3")
		Assert.False(RegistryCleaner.VerifyEntries(False, True))
	End Sub

	<Fact>
	Public Sub BinaryValuesWithoutMarkerStayAndTheFallbackSubkeyGoes()
		Dim found As Boolean = True
		RegistryCleaner.ScrubBinaryValues(found)
		Assert.False(found)

		' Only letters and digits are compared, so the placeholder marker (with its "-") never matches.
		Registry.SetValue("HKEY_CURRENT_USER\" & BinaryKey, "v", Text.Encoding.Unicode.GetBytes("S-1795886463"), RegistryValueKind.Binary)
		Registry.CurrentUser.CreateSubKey(FallbackParent & "\S-1795907750").Close()

		RegistryCleaner.ScrubBinaryValues(found)

		Assert.True(found)
		Assert.Null(Registry.CurrentUser.OpenSubKey(FallbackParent & "\S-1795907750"))
		Assert.NotNull(Registry.GetValue("HKEY_CURRENT_USER\" & BinaryKey, "v", Nothing))
		' With the subkey gone nothing more is removed.
		RegistryCleaner.ScrubBinaryValues(found)
		Assert.False(found)
	End Sub

End Class

Public Class UtilityTests

	<Fact>
	Public Sub DeleteFileIfExistsDeletesAndIgnoresAMissingFile()
		Dim file As String = Path.GetTempFileName()
		FileCleaner.DeleteFileIfExists(file)
		Assert.False(IO.File.Exists(file))
		FileCleaner.DeleteFileIfExists(file)
	End Sub

	<Fact>
	Public Sub CombinePathsGivesEmptyTextForABadPath()
		Assert.Equal(Path.Combine("a", "b"), PathHelper.CombinePaths("a", "b"))
		Assert.Equal(String.Empty, PathHelper.CombinePaths("a" & ChrW(0), "b"))
	End Sub

End Class
