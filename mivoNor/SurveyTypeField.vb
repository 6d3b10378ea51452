''' <summary>
''' Links one field to one survey type and records whether the field is hidden, optional or
''' mandatory there and where it sorts in the input list. The key, field and survey type are
''' resolved through lookups in the shared static data rather than stored as text, and the display
''' requirement is kept as a numeric ID. Sort order is an optional override on top of the field's
''' own default. The move commands reorder a collection supplied from outside while swapping the
''' sort orders of the two items involved.
''' </summary>
Public Class SurveyTypeField
    Inherits DBClasses.DBC_SurveyTypeField
    Implements IUniqueKey
    Public Overrides ReadOnly Property XMLGroupName As String = "SurveyTypeField"
    Public Overrides Property Description As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "STF"
    ''' <summary>
    ''' The key is not stored on this row. Reading it returns the referenced field's key, and
    ''' writing it replaces Field with the static field that has that key, so the key follows
    ''' whichever field is referenced.
    ''' </summary>
    Public Overrides Property Key As String
        Get
            Return Field.FieldKey
        End Get
        Set(ByVal value As String)
            Field = aEStatic.ArbStaticData.Fields.ItemByKey(value)
        End Set
    End Property
    ''' <summary>
    ''' Only the numeric RequiredFieldID is kept. The getter looks the object up in static data on
    ''' every read, and assigning Nothing stores 0.
    ''' </summary>
    Public Property RequiredField As RequiredField
        Get
            Return aEStatic.ArbStaticData.RequiredFields.ItemByID(RequiredFieldID)
        End Get
        Set(ByVal value As RequiredField)
            If value Is Nothing Then
                RequiredFieldID = 0
            Else
                RequiredFieldID = value.ID
            End If
            OnPropertyChanged("RequiredField")
        End Set
    End Property
    ''' <summary>
    ''' Effective position in the input list: an explicit SortOrder wins, otherwise the field's
    ''' default FieldSort is used, or 0 when no field is set. The setter stores an override only
    ''' when it differs from the default. For example, with FieldSort 5, setting 5 clears SortOrder
    ''' and reading still gives 5, while setting 7 stores 7.
    ''' </summary>
    Public Property UserSortOrder As Integer
        Get
            If SortOrder.HasValue Then
                Return SortOrder
            ElseIf Field Is Nothing Then
                Return 0
            Else
                Return Field.FieldSort
            End If
        End Get
        Set(ByVal value As Integer)
            If value = Field.FieldSort Then
                SortOrder = Nothing
            Else
                SortOrder = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' False when the field's definition belongs to the Site or Survey object type, and true for
    ''' any other object type.
    ''' </summary>
    Public ReadOnly Property IsTreeInputField As Boolean
        Get
            Select Case Field.FieldDefinition.ObjectName
                Case Field.ObjectTypes.Site, Field.ObjectTypes.Survey
                    Return False
                Case Else
                    Return True
            End Select
        End Get
    End Property
    ''' <summary>
    ''' RequiredFieldID 1 and 2 count as displayed, and 0 or lower does not, matching the Optional,
    ''' Mandatory and Hidden labels that ToString gives.
    ''' </summary>
    Public ReadOnly Property IsDisplayed As Boolean
        Get
            Return RequiredFieldID >= 1
        End Get
    End Property
    ''' <summary>
    ''' Only ID 2 means mandatory, and the numbered variants below apply the same test.
    ''' </summary>
    Public ReadOnly Property IsRequired As Boolean
        Get
            Return RequiredFieldID = 2
        End Get
    End Property
    Public ReadOnly Property IsRequired1 As Boolean
        Get
            Return RequiredFieldID = 2
        End Get
    End Property
    Public ReadOnly Property IsRequired2 As Boolean
        Get
            Return RequiredFieldID = 2
        End Get
    End Property
    Public ReadOnly Property IsRequired3 As Boolean
        Get
            Return RequiredFieldID = 2
        End Get
    End Property
    ''' <summary>
    ''' Backed by a reference holder that resolves against the static SurveyTypes list using the
    ''' SurveyTypeID column.
    ''' </summary>
    Public Property [SurveyType] As SurveyType
        Get
            Return _SurveyType("SurveyType")
        End Get
        Set(value As SurveyType)
            _SurveyType.SetValue(value, "SurveyType")
        End Set
    End Property
    Private _SurveyType As New IQItem.ReferenceValue(Of SurveyType)(Me, aEStatic.ArbStaticData.SurveyTypes, "SurveyTypeID")
    ''' <summary>
    ''' Backed in the same way against the static Fields list by FieldID; Key, UserSortOrder and
    ''' IsTreeInputField all read through this reference.
    ''' </summary>
    Public Property [Field] As Field
        Get
            Return _Field("Field")
        End Get
        Set(value As Field)
            _Field.SetValue(value, "Field")
        End Set
    End Property
    Private _Field As New IQItem.ReferenceValue(Of Field)(Me, aEStatic.ArbStaticData.Fields, "FieldID")
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Overrides Function ToString() As String
        ' Labels the row as field / survey type / requirement, with 1 as Optional, 2 as Mandatory
        ' and every other ID as Hidden.
        Select Case RequiredFieldID
            Case 1
                Return [Field].ToString & " / " & [SurveyType].ToString & " / Optional"
            Case 2
                Return [Field].ToString & " / " & [SurveyType].ToString & " / Mandatory"
            Case Else
                Return [Field].ToString & " / " & [SurveyType].ToString & " / Hidden"
        End Select
    End Function
    ''' <summary>
    ''' The ordered list that the move commands act on. It must be set before either command runs,
    ''' and this item must be in it.
    ''' </summary>
    Public Property InputCollection As Collection
    ''' <summary>
    ''' Swaps effective sort orders with the previous item, then moves this item in front of it.
    ''' SortOrder is assigned directly, so both values are stored as overrides even when one equals
    ''' a field default. For [A, B, C] run on C, other is B, and C is removed and reinserted at B's
    ''' index 1, giving [A, C, B]. On the first item the command does nothing.
    ''' </summary>
    Public ReadOnly Property MoveUpCommand As RelayCommand = New RelayCommand(Sub()
                                                                                  Dim pos As Integer = InputCollection.IndexOf(Me)
                                                                                  If pos = 0 Then Return
                                                                                  Dim other As SurveyTypeField = InputCollection(pos - 1)
                                                                                  'swap the sort orders
                                                                                  Dim SortOrd = UserSortOrder
                                                                                  Me.SortOrder = other.UserSortOrder
                                                                                  other.SortOrder = SortOrd
                                                                                  'reorder the collections
                                                                                  InputCollection.Remove(Me)
                                                                                  InputCollection.Insert(InputCollection.IndexOf(other), Me)
                                                                              End Sub)
    ''' <summary>
    ''' Mirrors MoveUpCommand. On the last item it does nothing; otherwise it swaps orders with the
    ''' next item, then removes that item and reinserts it at this item's index. Run on A in [A, B,
    ''' C], the result is [B, A, C].
    ''' </summary>
    Public ReadOnly Property MoveDownCommand As RelayCommand = New RelayCommand(Sub()
                                                                                    Dim pos As Integer = InputCollection.IndexOf(Me)
                                                                                    If pos >= InputCollection.Count - 1 Then Return
                                                                                    Dim other As SurveyTypeField = InputCollection(pos + 1)
                                                                                    'swap the sort orders
                                                                                    Dim SortOrd = UserSortOrder
                                                                                    Me.SortOrder = other.UserSortOrder
                                                                                    other.SortOrder = SortOrd
                                                                                    'reorder the collections
                                                                                    InputCollection.Remove(other)
                                                                                    InputCollection.Insert(InputCollection.IndexOf(Me), other)
                                                                                End Sub)
    Class Collection
        Inherits DBClasses.DBC_SurveyTypeField.Collection

        Protected Property ItemByKeyReturnsValue As Boolean = True
        Public Sub Reset()
            For Each item As SurveyTypeField In Me
                'do nothing
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Runs once before the type is first used and registers SortOrder and UserSortOrder as linked
    ''' properties with IQItem.
    ''' </summary>
    Shared Sub New()
        IQItem.AddLink(New StackFrame, "SortOrder", "UserSortOrder")
    End Sub
End Class
