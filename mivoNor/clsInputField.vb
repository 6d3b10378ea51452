Namespace Global.arbDB

    ''' <summary>
    ''' Marker texts the Excel export writes into cells.
    ''' </summary>
    Public Class clsInputField
        Public Const xlyes As String = "Yes"
        Public Const xlno As String = "No"
        ''' <summary>No re-inspection date: a one-off inspection.</summary>
        Public Const xlonetime As String = "One time"
        ''' <summary>No value to show; the importer reads "N/A" back as no value.</summary>
        Public Const xlnovalue As String = "N/A"
    End Class

End Namespace
