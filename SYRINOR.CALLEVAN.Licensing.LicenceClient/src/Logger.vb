''' <summary>
''' Trace output of the licence client: an information line and a warning line, each a format
''' with its arguments. TraceLogger writes both to System.Diagnostics.Trace.
''' </summary>
Friend Interface Logger

	Sub Info(ByVal format As String, ByVal ParamArray args As Object())

	Sub Warning(ByVal format As String, ByVal ParamArray args As Object())

End Interface
