Imports SYRINOR

''' <summary>
''' The kinds of install folder that InstallInfo describes, as the toolkit's folder types.
''' </summary>
Friend Enum InstallKind
	Standard = Folders.DirectoryType.Install
End Enum

''' <summary>
''' The install folder, as the toolkit (008_SYRINOR) finds it: Folders.GetInstallDirectory, which
''' throws when no registered folder holds the add-in.
''' </summary>
Friend NotInheritable Class InstallInfo

	Friend Shared Function GetInstallFolder() As String
		Return Describe(InstallKind.Standard)
	End Function

	Friend Shared Function Describe(ByVal kind As InstallKind) As String
		Return Folders.GetInstallDirectory(CType(kind, Folders.DirectoryType))
	End Function

End Class
