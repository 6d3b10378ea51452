' Holds an organisation-type flag record as a change-notifying item and converts it to and from
' the webApi.OrganisationTypeFlag transport object. Each setter skips an unchanged value,
' validates string fields, stores the value and then calls OnPropertyChanged with the property
' name. GetAPIModel copies the current fields out. The shared SetAPIModel overloads push an API
' object back through those same setters, so validation and notifications also apply on the way
' in. Unlike the other lookup classes here, it derives from IQItem and carries no timestamp or
' audit fields.
Namespace DBClasses


  Public MustInherit Class DBC_OrganisationTypeFlag
    Inherits IQItem

    Private _OrganisationTypeShortName As String = ""
    Public Property OrganisationTypeShortName() As String
      Get
        Return _OrganisationTypeShortName
      End Get
      Set(ByVal value As String)
        ' VB's string = treats Nothing and "" as equal, so assigning Nothing while the field holds
        ' "" returns here and the field stays "". A no-op assignment therefore raises no
        ' notification.
        If _OrganisationTypeShortName = value Then Exit Property
        ' Runs before the assignment, so if the validator throws, the old value stays and no
        ' change is raised.
        Validation.ValidateText(value, "Organisation Type Short Name", 0, 50)
        _OrganisationTypeShortName = value
        OnPropertyChanged("OrganisationTypeShortName")
      End Set
    End Property


    Private _OrganisationTypeDescription As String = ""
    Public Property OrganisationTypeDescription() As String
      Get
        Return _OrganisationTypeDescription
      End Get
      Set(ByVal value As String)
        If _OrganisationTypeDescription = value Then Exit Property
        Validation.ValidateText(value, "Organisation Type Description", 0, 100)
        _OrganisationTypeDescription = value
        OnPropertyChanged("OrganisationTypeDescription")
      End Set
    End Property


    Private _OrganisationTypeKey As String = ""
    Public Property OrganisationTypeKey() As String
      Get
        Return _OrganisationTypeKey
      End Get
      Set(ByVal value As String)
        If _OrganisationTypeKey = value Then Exit Property
        Validation.ValidateText(value, "Organisation Type Key", 0, 50)
        _OrganisationTypeKey = value
        OnPropertyChanged("OrganisationTypeKey")
      End Set
    End Property


    Private _IsDefault As Boolean
    Public Property IsDefault() As Boolean
      Get
        Return _IsDefault
      End Get
      Set(ByVal value As Boolean)
        If _IsDefault = value Then Exit Property
        _IsDefault = value
        OnPropertyChanged("IsDefault")
      End Set
    End Property


    Private _IsDeleted As Boolean
    Public Property IsDeleted() As Boolean
      Get
        Return _IsDeleted
      End Get
      Set(ByVal value As Boolean)
        If _IsDeleted = value Then Exit Property
        _IsDeleted = value
        OnPropertyChanged("IsDeleted")
      End Set
    End Property

    Public Function GetAPIModel() As webApi.OrganisationTypeFlag
      Dim itm As New webApi.OrganisationTypeFlag
      itm.id = ID
      itm.organisationTypeShortName = OrganisationTypeShortName
      itm.organisationTypeDescription = OrganisationTypeDescription
      itm.organisationTypeKey = OrganisationTypeKey
      itm.isDefault = IsDefault
      itm.isDeleted = IsDeleted
      Return itm
    End Function

    ''' <summary>
    ''' Creates a new OrganisationTypeFlag and fills it through the two-argument overload below.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.OrganisationTypeFlag) As OrganisationTypeFlag
      Dim itm As New OrganisationTypeFlag
      Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Values go through the property setters in this order, ID first. If a string fails
    ''' validation, the earlier fields are already written to itm and the later ones are not.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.OrganisationTypeFlag, ByVal itm As OrganisationTypeFlag) As OrganisationTypeFlag
      itm.ID = api.id
      itm.OrganisationTypeShortName = api.organisationTypeShortName
      itm.OrganisationTypeDescription = api.organisationTypeDescription
      itm.OrganisationTypeKey = api.organisationTypeKey
      itm.IsDefault = api.isDefault
      itm.IsDeleted = api.isDeleted
      Return itm
    End Function



    ''' <summary>
    ''' Empty and MustInherit, so a concrete subclass must supply the list of OrganisationTypeFlag
    ''' items.
    ''' </summary>
    Public MustInherit Class Collection
      Inherits IQItem.Collection(Of OrganisationTypeFlag)


    End Class


  End Class

End Namespace
