''' <summary>
''' Timed test runs: the drawing reports its steps through Test, which reach TestFeedback while
''' IsTesting is set. "Complete" ends one survey's run.
''' </summary>
Public Class Testing
    Public Shared Property IsTesting As Boolean
    ''' <summary>The first tree plotted, kept for the test script.</summary>
    Public Shared Property TestTree As Tree
    Public Shared Event TestFeedback(message As String)

    Public Shared Sub Test(message As String)
        If IsTesting Then RaiseEvent TestFeedback(message)
    End Sub
End Class
