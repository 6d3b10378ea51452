Namespace webApi
    Public Class Work
        Implements IQItem

        Public Property workShortName As String Implements IQItem.workShortName
        Public Property workDescription As String Implements IQItem.workDescription
        Public Property workInput As String Implements IQItem.workInput
        Public Property workKey As String Implements IQItem.workKey
        Public Property noFurtherAction As Boolean Implements IQItem.noFurtherAction
        Public Property isDefault As Boolean Implements IQItem.isDefault
        Public Property isDeleted As Boolean Implements IQItem.isDeleted
        ''' <summary>
        ''' Each Work starts with its own empty options collection, so options is never Nothing
        ''' unless a caller assigns Nothing through the setter.
        ''' </summary>
        Public Property options As New WorkOption.Collection

        Public Class Collection
            Inherits IQItem.Collection(Of Work)
        End Class

    End Class
End Namespace
