Partial Class Survey
    ''' <summary>
    ''' The reference lists may be reloaded from the server once connected, so their views are
    ''' announced again.
    ''' </summary>
    Private Sub OnSqlConnectedChanged(sender As Object, e As EventArgs)
        OnPropertyChanged("SurveyTypes")
        OnPropertyChanged("Surveyors")
        OnPropertyChanged("Weathers")
        OnPropertyChanged("LeafTypes")
    End Sub
End Class
