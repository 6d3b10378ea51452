' Stores a question type name and a deleted flag on an IQItem rather than an IQStaticItem base,
' and maps both to and from mivoNor.webApi.QuestionType. Each setter skips unchanged values and
' otherwise raises OnPropertyChanged. The name is passed to Validation.ValidateText with limits 0
' and 50 before it is stored.
Namespace DBClasses
Public MustInherit Class DBC_QuestionType
    Inherits mivoNor.IQItem

#Region "Private Variables"
    Private _QuestionType As String = ""
    Private _IsDeleted As Boolean
#End Region

#Region "Standard Properties"
    Public Property QuestionType() As String
        Get
            Return _QuestionType
        End Get
        Set (ByVal Value As String)
            If _QuestionType = Value Then
                Exit Property
            End If
            Validation.ValidateText(Value, "Question Type", 0, 50)
            _QuestionType = Value
            OnPropertyChanged("QuestionType")
        End Set
    End Property

    ''' <summary>
    ''' Declared without Overrides here, unlike the IsDeleted members on the IQStaticItem-based
    ''' classes.
    ''' </summary>
    Public Property IsDeleted() As Boolean
        Get
            Return _IsDeleted
        End Get
        Set (ByVal Value As Boolean)
            If _IsDeleted = Value Then
                Exit Property
            End If
            _IsDeleted = Value
            OnPropertyChanged("IsDeleted")
        End Set
    End Property
#End Region

#Region "Standard Methods"
        Public Function GetAPIModel() As mivoNor.webApi.QuestionType
            Dim m As New mivoNor.webApi.QuestionType
            With m
                .id = Me.ID
                .questionType = Me.QuestionType
                .isDeleted = Me.IsDeleted
            End With
            Return m
        End Function

        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.QuestionType) As mivoNor.QuestionType
            Dim d As New mivoNor.QuestionType
            Return SetAPIModel(api, d)
        End Function

        ''' <summary>
        ''' Copies through the setters, so an unchanged name neither re-runs validation nor raises a
        ''' notification.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.QuestionType, ByVal itm As mivoNor.QuestionType) As mivoNor.QuestionType
            With itm
                .ID = api.id
                .QuestionType = api.questionType
                .IsDeleted = api.isDeleted
            End With
            Return itm
        End Function
#End Region

#Region "Inherited Collection Class"
    ''' <summary>
    ''' The collection derives from IQItem.Collection to match this class's base, typed to
    ''' mivoNor.QuestionType.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQItem.Collection(Of mivoNor.QuestionType)

    End Class
#End Region

End Class
End Namespace
