' Base for a record on IQStaticItem that holds a survey type ID, a field ID, a required-field ID,
' a label and an overriding nullable SortOrder. Setters skip unchanged values and otherwise raise
' OnPropertyChanged; only Label is checked by ValidateText. GetAPIModel and SetAPIModel copy these
' five properties plus ID to and from webApi.SurveyTypeField, SetAPIModel going through the
' setters.
Namespace DBClasses
Public MustInherit Class DBC_SurveyTypeField
    Inherits IQStaticItem

#Region " Constructors "


#End Region

#Region " Propeties "
    Private _SurveyTypeID As Integer
    Public Property SurveyTypeID() As Integer
        Get
            Return Me._SurveyTypeID
        End Get
        Set(ByVal value As Integer)
            If _SurveyTypeID = value Then Exit Property
            _SurveyTypeID = value
            OnPropertyChanged("SurveyTypeID")
        End Set
    End Property

    Private _FieldID As Integer
    Public Property FieldID() As Integer
        Get
            Return Me._FieldID
        End Get
        Set(ByVal value As Integer)
            If _FieldID = value Then Exit Property
            _FieldID = value
            OnPropertyChanged("FieldID")
        End Set
    End Property

    Private _RequiredFieldID As Integer
    ''' <summary>
    ''' A plain Integer, so an unset value reads 0 rather than Nothing.
    ''' </summary>
    Public Property RequiredFieldID() As Integer
        Get
            Return Me._RequiredFieldID
        End Get
        Set(ByVal value As Integer)
            If _RequiredFieldID = value Then Exit Property
            _RequiredFieldID = value
            OnPropertyChanged("RequiredFieldID")
        End Set
    End Property

    Private _Label As String = ""
    ''' <summary>
    ''' Bounds 0 and 250 go to ValidateText before assignment, so a throw leaves the old label in
    ''' place.
    ''' </summary>
    Public Property Label() As String
        Get
            Return Me._Label
        End Get
        Set(ByVal value As String)
            If _Label = value Then Exit Property
            Validation.ValidateText(value, "Label", 0, 250)
            _Label = value
            OnPropertyChanged("Label")
        End Set
    End Property

    Private _SortOrder As Nullable(Of Integer)
    ''' <summary>
    ''' Overrides the base SortOrder. Equals on the Nullable treats two Nothing values as equal, so
    ''' clearing an unset order raises no event, while changing 3 to Nothing does.
    ''' </summary>
    Public Overrides Property SortOrder() As Nullable(Of Integer)
        Get
            Return Me._SortOrder
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If _SortOrder.Equals(value) Then Exit Property
            _SortOrder = value
            OnPropertyChanged("SortOrder")
        End Set
    End Property


#End Region ' " Properties "

#Region " API "

    Public Function GetAPIModel() As webApi.SurveyTypeField
        Dim api As New webApi.SurveyTypeField()
        api.id = ID
        api.surveyTypeID = SurveyTypeID
        api.fieldID = FieldID
        api.requiredFieldID = RequiredFieldID
        api.label = Label
        api.sortOrder = SortOrder

        Return api
    End Function

    Public Shared Function SetAPIModel(api As webApi.SurveyTypeField) As SurveyTypeField
        Dim itm As New SurveyTypeField()

        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Copies onto the given item through its setters, ID first, and returns the same instance.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.SurveyTypeField, itm As SurveyTypeField) As SurveyTypeField
        itm.ID = api.id
        itm.SurveyTypeID = api.surveyTypeID
        itm.FieldID = api.fieldID
        itm.RequiredFieldID = api.requiredFieldID
        itm.Label = api.label
        itm.SortOrder = api.sortOrder

        Return itm
    End Function

#End Region

#Region " Collection "

    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of SurveyTypeField)

    End Class

#End Region

End Class

End Namespace
