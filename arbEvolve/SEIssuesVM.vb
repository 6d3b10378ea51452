''' <summary>
''' Loads the arbEvolve issues on a background worker when IssuesLog is first read; the Exception
''' overload of LoadIssuesLog then logs any failure or stores the loaded issues and announces the
''' change.
''' </summary>
Public Class SEIssuesVM
	Inherits BaseVM

	Property Organisation As String
	Private _IssuesLog As mivoNor.SEWeb
	Private tbwLoadIssuesLog As New mivoNor.TimedBackgroundWorker("tbwLoadIssuesLog", AddressOf LoadIssuesLog, AddressOf LoadIssuesLog)

	Public ReadOnly Property IssuesLog() As mivoNor.SEWeb
		Get
			' Returns Nothing until loading ends, and each read while still empty calls
			' TriggerWork again.
			If _IssuesLog Is Nothing Then tbwLoadIssuesLog.TriggerWork()
			Return _IssuesLog
		End Get
	End Property

	Private Sub LoadIssuesLog()
		mivoNor.SEWeb.Issues.LoadIssues("arbEvolve")
	End Sub
	Private Sub LoadIssuesLog(ex As Exception)
		If ex IsNot Nothing Then
			mivoNor.EH.Log(ex)
		Else
			_IssuesLog = mivoNor.SEWeb.Issues
			' Makes bindings read IssuesLog again, since earlier reads got Nothing.
			OnPropertyChanged("IssuesLog")
		End If
	End Sub

End Class
