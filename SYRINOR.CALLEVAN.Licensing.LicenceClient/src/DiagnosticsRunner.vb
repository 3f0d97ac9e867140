''' <summary>
''' The diagnostics window: once shown, it builds the report with CreateDiagnosticsReport, showing
''' the progress on its bar, then shows the report text. An exception that leaves
''' CreateDiagnosticsReport is shown in place of the report.
''' </summary>
Friend NotInheritable Class DiagnosticsRunner
	Inherits Form
	Implements IProgressReporter

	Private ReadOnly _progress As New ProgressBar()
	Private ReadOnly _report As New TextBox()

	Friend Shared Sub Run()
		Using runner As New DiagnosticsRunner()
			runner.ShowDialog()
		End Using
	End Sub

	Private Sub New()
		Text = My.Application.Info.Title
		ClientSize = New Drawing.Size(640, 480)
		_progress.Dock = DockStyle.Top
		_report.Multiline = True
		_report.ReadOnly = True
		_report.ScrollBars = ScrollBars.Both
		_report.Dock = DockStyle.Fill
		Controls.Add(_report)
		Controls.Add(_progress)
	End Sub

	Protected Overrides Sub OnShown(ByVal e As EventArgs)
		Dim licenceResult, registryResult, binaryResult, hardwareResult As Boolean

		MyBase.OnShown(e)
		Try
			_report.Text = CreateDiagnosticsReport(Me, licenceResult, registryResult, binaryResult, hardwareResult)
		Catch ex As Exception
			_report.Text = ex.Message
		End Try
	End Sub

	Public Sub ReportProgress(ByVal percent As Integer) Implements IProgressReporter.ReportProgress
		_progress.Value = percent
		_progress.Refresh()
	End Sub

End Class
