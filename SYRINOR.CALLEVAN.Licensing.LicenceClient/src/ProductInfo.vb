''' <summary>
''' The version of this program.
''' </summary>
Friend NotInheritable Class ProductInfo

	Friend Shared Function GetVersion() As Version
		Return My.Application.Info.Version
	End Function

End Class
