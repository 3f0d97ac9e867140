''' <summary>
''' Trace output of the licence client: an information line and a warning line, each a format
''' with its arguments. TraceLogger writes both to System.Diagnostics.Trace.
''' </summary>
Friend Interface Logger

	Sub __n9140f6e78adb5c2b7d84ab39(ByVal format As String, ByVal ParamArray args As Object())

	Sub __nb682f539089dda66cf081034(ByVal format As String, ByVal ParamArray args As Object())

End Interface
