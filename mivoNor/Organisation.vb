''' <summary>
''' Maps the generated organisation record onto the common lookup members, using OrganisationName as
''' the description and prefix "Org". It treats OrganisationTypeFlag as a bit set, with one bit
''' marking contractors.
''' </summary>
Public Class Organisation
    Inherits DBClasses.DBC_Organisation
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "Organisation"

    Public Overrides Property Description() As String
        Get
            Return OrganisationName
        End Get
        Set(ByVal value As String)
            OrganisationName = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "Org"
        End Get
    End Property

    ''' <summary>
    ''' The key is held only in this private field, not in a generated column, so it starts as
    ''' Nothing until set.
    ''' </summary>
    Private _key As String
    Public Overrides Property Key() As String
        Get
            Return _key
        End Get
        Set(ByVal value As String)
            _key = value
        End Set
    End Property

    Public Property IsContractor As Boolean
        Get
            ' True only when the Contractor bit is set, whatever other type bits are also set.
            Return (OrganisationTypeFlag And Organisation.OrgTypeValues.Contractor) = Organisation.OrgTypeValues.Contractor
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ' Or sets the bit and And Not clears it, leaving every other bit alone. With a
                ' flag of 0, setting true gives Contractor, and setting false again gives 0.
                OrganisationTypeFlag = OrganisationTypeFlag Or Organisation.OrgTypeValues.Contractor
            Else
                OrganisationTypeFlag = OrganisationTypeFlag And Not Organisation.OrgTypeValues.Contractor
            End If
        End Set
    End Property

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_Organisation.Collection


    End Class
End Class
