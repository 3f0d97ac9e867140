''' <summary>
''' Receives the progress of a long job in percent (0 to 100).
''' </summary>
Friend Interface IProgressReporter

	Sub ReportProgress(ByVal percent As Integer)

End Interface
