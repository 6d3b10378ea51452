''' <summary>
''' Maps the generated form record onto the common lookup members, with Description over
''' FormDescription, Key over FormKey and prefix "Fm".
''' </summary>
Public Class Form
    Inherits DBClasses.DBC_Form
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "Form"

    Public Overrides Property Description() As String
        Get
            Return FormDescription
        End Get
        Set(ByVal value As String)
            FormDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "Fm"
        End Get
    End Property

    Public Overrides Property Key() As String
        Get
            Return FormKey
        End Get
        Set(ByVal value As String)
            FormKey = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the description alone, so forms with equal descriptions share one unique key whatever
    ''' their keys.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_Form.Collection

    End Class
End Class
