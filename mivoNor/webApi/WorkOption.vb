Namespace webApi

    ''' <summary>
    ''' Holds values only: every member is an auto-implemented property, so any shared behaviour
    ''' comes from IQItem rather than from this class.
    ''' </summary>
    Public Class WorkOption
        Inherits IQItem


        Public Property workID As Integer
        Public Property workOptionShortName As String
        Public Property workOptionDescription As String


        Public Property workOptionInput As String
        Public Property workOptionKey As String
        Public Property noFurtherAction As Boolean
        Public Property isDefault As Boolean
        Public Property isDeleted As Boolean
        Public Property tS As Byte()
        ''' <summary>
        ''' Date is a value type, so createdDate and modifiedDate read as Date.MinValue until
        ''' assigned, never Nothing.
        ''' </summary>
        Public Property createdDate As Date
        ''' <summary>
        ''' Integer user IDs default to 0 when unset.
        ''' </summary>
        Public Property createdByUserID As Integer
        Public Property modifiedDate As Date
        Public Property modifiedByUserID As Integer

        ''' <summary>
        ''' Typed list of WorkOption built on the generic IQItem.Collection base, the same pattern
        ''' subOptions uses through WorkSubOption.Collection.
        ''' </summary>
        Public Class Collection
            Inherits IQItem.Collection(Of WorkOption)

        End Class
        ''' <summary>
        ''' Created with the record, so a new WorkOption starts with an empty sub-option list rather
        ''' than Nothing.
        ''' </summary>
        Public Property subOptions As New WorkSubOption.Collection

    End Class
End Namespace
