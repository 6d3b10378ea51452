' Base for a sub-category lookup record on IQStaticItem, with three validated text fields and
' overriding default and deleted flags, but no timestamp or audit columns. GetAPIModel and
' SetAPIModel copy exactly these five properties plus ID to and from webApi.SubCategory.
' SetAPIModel writes through the setters, so the length checks and change events apply.
Namespace DBClasses
Public MustInherit Class DBC_SubCategory
    Inherits IQStaticItem

#Region " Constructors "


#End Region

#Region " Propeties "
    Private _SubCategoryShortName As String = ""
    Public Property SubCategoryShortName() As String
        Get
            Return Me._SubCategoryShortName
        End Get
        Set(ByVal value As String)
            If _SubCategoryShortName = value Then Exit Property
            Validation.ValidateText(value, "Sub Category Short Name", 0, 50)
            _SubCategoryShortName = value
            OnPropertyChanged("SubCategoryShortName")
        End Set
    End Property

    Private _SubCategoryDescription As String = ""
    ''' <summary>
    ''' The description is validated with bounds 0 and 100, while the short name and key use 0 and
    ''' 50.
    ''' </summary>
    Public Property SubCategoryDescription() As String
        Get
            Return Me._SubCategoryDescription
        End Get
        Set(ByVal value As String)
            If _SubCategoryDescription = value Then Exit Property
            Validation.ValidateText(value, "Sub Category Description", 0, 100)
            _SubCategoryDescription = value
            OnPropertyChanged("SubCategoryDescription")
        End Set
    End Property

    Private _SubCategoryKey As String = ""
    Public Property SubCategoryKey() As String
        Get
            Return Me._SubCategoryKey
        End Get
        Set(ByVal value As String)
            If _SubCategoryKey = value Then Exit Property
            Validation.ValidateText(value, "Sub Category Key", 0, 50)
            _SubCategoryKey = value
            OnPropertyChanged("SubCategoryKey")
        End Set
    End Property

    Private _IsDefault As Boolean
    Public Overrides Property IsDefault() As Boolean
        Get
            Return Me._IsDefault
        End Get
        Set(ByVal value As Boolean)
            If _IsDefault = value Then Exit Property
            _IsDefault = value
            OnPropertyChanged("IsDefault")
        End Set
    End Property

    Private _IsDeleted As Boolean
    ''' <summary>
    ''' Overrides the base flag. The equality guard means setting it to its current value raises no
    ''' IsDeleted event.
    ''' </summary>
    Public Overrides Property IsDeleted() As Boolean
        Get
            Return Me._IsDeleted
        End Get
        Set(ByVal value As Boolean)
            If _IsDeleted = value Then Exit Property
            _IsDeleted = value
            OnPropertyChanged("IsDeleted")
        End Set
    End Property


#End Region ' " Properties "

#Region " API "

    Public Function GetAPIModel() As webApi.SubCategory
        Dim api As New webApi.SubCategory()
        api.id = ID
        api.subCategoryShortName = SubCategoryShortName
        api.subCategoryDescription = SubCategoryDescription
        api.subCategoryKey = SubCategoryKey
        api.isDefault = IsDefault
        api.isDeleted = IsDeleted

        Return api
    End Function

    ''' <summary>
    ''' Creates a new SubCategory and delegates to the two-argument overload, so there is a single
    ''' mapping.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.SubCategory) As SubCategory
        Dim itm As New SubCategory()

        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Copies into the supplied item and returns that same instance, so callers can refresh an
    ''' object that already has listeners attached. A webApi.SubCategory with a null subCategoryKey
    ''' leaves an existing "" key unchanged, since VB treats Nothing and "" as equal strings.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.SubCategory, itm As SubCategory) As SubCategory
        itm.ID = api.id
        itm.SubCategoryShortName = api.subCategoryShortName
        itm.SubCategoryDescription = api.subCategoryDescription
        itm.SubCategoryKey = api.subCategoryKey
        itm.IsDefault = api.isDefault
        itm.IsDeleted = api.isDeleted

        Return itm
    End Function

#End Region

#Region " Collection "

    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of SubCategory)

    End Class

#End Region

End Class

End Namespace
