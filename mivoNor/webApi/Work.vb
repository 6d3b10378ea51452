Namespace webApi
    Public Class Work
        Inherits IQItem

        Public Property workShortName As String
        Public Property workDescription As String
        Public Property workInput As String
        Public Property workKey As String
        Public Property noFurtherAction As Boolean
        Public Property isDefault As Boolean
        Public Property isDeleted As Boolean
        ''' <summary>
        ''' Each new Work gets its own WorkOption.Collection instance when constructed, so options
        ''' is not Nothing unless something assigns Nothing later.
        ''' </summary>
        Public Property options As New WorkOption.Collection

        ''' <summary>
        ''' Adds no members, only fixing IQItem.Collection's item type to Work.
        ''' </summary>
        Public Class Collection
            Inherits IQItem.Collection(Of Work)
        End Class

    End Class
End Namespace
