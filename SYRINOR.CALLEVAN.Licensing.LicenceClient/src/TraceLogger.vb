<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
<System.Runtime.InteropServices.ComVisible(False)>
Friend NotInheritable Class TraceLogger
	Implements Logger

#Region "Methods"

	''' <summary>
	''' The message is formatted with args first, then wrapped in a fixed template. A placeholder
	''' with no matching arg throws FormatException out of the logger.
	''' </summary>
	Public Sub LogInformation(ByVal format As String, ByVal ParamArray args As Object()) Implements Logger.Info
		Trace.WriteLine(String.Format(StringTable.GetString(-1795892519), String.Format(format, args)))
	End Sub

	Public Sub LogWarning(ByVal format As String, ByVal ParamArray args As Object()) Implements Logger.Warning
		Trace.WriteLine(String.Format(StringTable.GetString(-1795892504), String.Format(format, args)))
	End Sub

#End Region

End Class
