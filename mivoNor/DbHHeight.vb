''' <summary>
''' Maps the generated DbH height record onto the common lookup members, with prefix "H", and its
''' collection adds a lookup by description.
''' </summary>
Public Class DbHHeight
    Inherits DBClasses.DBC_DbHHeight
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "DbHHeight"

    Public Overrides Property Description() As String
        Get
            Return DbHHeightDescription
        End Get
        Set(ByVal value As String)
            DbHHeightDescription = value
            ' Only Description raises a change notice here. Setting Key does not.
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "H"
        End Get
    End Property

    Public Overrides Property Key() As String
        Get
            Return DbHHeightKey
        End Get
        Set(ByVal value As String)
            DbHHeightKey = value
        End Set
    End Property

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_DbHHeight.Collection
        ''' <summary>
        ''' Compares the lower-cased texts, so "Tall" finds an item described as "TALL". It returns
        ''' the first match in collection order, or Nothing if none match. A null argument, or an
        ''' item with a null description, fails at ToLower.
        ''' </summary>
        Public Function ItemByDescription(ByVal description As String) As DbHHeight
            For Each item As DbHHeight In Me
                If item.DbHHeightDescription.ToLower = description.ToLower Then Return item
            Next
            Return Nothing
        End Function
    End Class

End Class
