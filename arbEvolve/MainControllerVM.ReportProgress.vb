Partial Public Class MainControllerVM

    ''' <summary>
    ''' Progress callback of the Excel export; shows the message as the busy status.
    ''' </summary>
    Private Sub UpdateTaskDialogStatus(message As String)
        SetSynchStatus(message)
    End Sub

End Class
