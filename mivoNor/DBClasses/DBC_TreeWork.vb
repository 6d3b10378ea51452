Namespace DBClasses
Public MustInherit Class DBC_TreeWork
Inherits TreeSurveyItem

#Region " Property Declarations "

    ''' <summary>
    ''' Nullable, so a work item can exist without a GUID; nothing in this class generates one.
    ''' </summary>
    Private _TreeWorkGUID As System.Nullable(Of System.Guid)
    Private _TreeSurveyID As Integer
    ''' <summary>
    ''' Held alongside TreeSurveyID; the two are copied independently and this class never checks
    ''' that they refer to the same survey.
    ''' </summary>
    Private _TreeSurveyGUID As System.Nullable(Of System.Guid)
    ''' <summary>
    ''' Double rather than Integer, so tree numbers with a fractional part can be stored; being
    ''' nullable, it can also be left empty.
    ''' </summary>
    Private _TreeNo As System.Nullable(Of Double)
    Private _WorkPriorityID As System.Nullable(Of Integer)
    ''' <summary>
    ''' Explicitly initialized to Nothing, which is already the default for a nullable, so all four
    ''' of these dates start empty.
    ''' </summary>
    Private _WorkRequiredByDate As System.Nullable(Of Date) = Nothing
    Private _AgreedStartDate As System.Nullable(Of Date) = Nothing
    Private _ActualStartDate As System.Nullable(Of Date) = Nothing
    Private _WorkCompletedDate As System.Nullable(Of Date) = Nothing
    Private _ContractorID As System.Nullable(Of Integer)
    Private _WorkID As System.Nullable(Of Integer)
    ''' <summary>
    ''' WorkOptionID and the two sub-option IDs are stored without any check against WorkID;
    ''' SetAPIModel relies on them being set before Work and WorkOption are reassigned.
    ''' </summary>
    Private _WorkOptionID As Nullable(Of Integer)
    Private _WorkSubOption1ID As Nullable(Of Integer)
    Private _WorkSubOption2ID As Nullable(Of Integer)
    Private _WorkDistance As System.Nullable(Of Double)
    ''' <summary>
    ''' Not nullable: an unset estimate is TimeSpan.Zero rather than empty, so zero time and no
    ''' estimate cannot be told apart.
    ''' </summary>
    Private _EstimatedTimeHours As System.TimeSpan
    Private _EstimatedCost As System.Nullable(Of Double)
    ''' <summary>
    ''' Like the estimate, a non-nullable TimeSpan that starts at TimeSpan.Zero.
    ''' </summary>
    Private _ActualTimeHours As System.TimeSpan
    ''' <summary>
    ''' Comment and note strings start as ""; since VB's = treats Nothing and "" as equal, assigning
    ''' Nothing to one that is still empty leaves it "" and raises nothing.
    ''' </summary>
    Private _WorksComments As String = ""
    Private _CompletionComments As String = ""
    Private _WorkPurposeID As System.Nullable(Of Integer)
    ''' <summary>
    ''' Stored as a bare ID; nothing in this class ties the status to the start or completion dates.
    ''' </summary>
    Private _WorkStatusID As System.Nullable(Of Integer)
    Private _WorkRecommendedStartID As System.Nullable(Of Integer)
    Private _RecommendedStartDate As System.Nullable(Of Date) = Nothing
    ''' <summary>
    ''' The flag and the FixedTimeCharge amount are stored independently; setting one neither clears
    ''' nor requires the other.
    ''' </summary>
    Private _IsFixedTimeCharge As Boolean
    ''' <summary>
    ''' Nullable, so the fixed charge can be empty even when IsFixedTimeCharge is True.
    ''' </summary>
    Private _FixedTimeCharge As System.Nullable(Of Double)
    Private _ExpensesNotes As String = ""
    ''' <summary>
    ''' Estimated and actual expense costs and ExpenseCharge are separate nullable values; this
    ''' class never totals or compares them.
    ''' </summary>
    Private _EstimatedExpenseCosts As System.Nullable(Of Double)
    Private _ActualExpenseCosts As System.Nullable(Of Double)
    Private _ExpenseCharge As System.Nullable(Of Double)
    ''' <summary>
    ''' Nullable like the other option IDs, so a job can have no repeat option set.
    ''' </summary>
    Private _WorkRepeatOptionID As Nullable(Of Integer)
    Private _PurchaseOrderReference As String = ""
    Private _IsDeleted As Boolean
    ''' <summary>
    ''' The setter decides equality with Validation.CompareByteArray, because = is not defined for
    ''' arrays in VB and Is would compare only references.
    ''' </summary>
    Private _TS As Byte()
    ''' <summary>
    ''' Stamped with the local time when the object is constructed; SetAPIModel overwrites it, so
    ''' loaded items carry the stored date instead.
    ''' </summary>
    Private _CreatedDate As Date = Now
    Private _CreatedByUserID As Integer
    Private _ModifiedDate As Date = Now
    ''' <summary>
    ''' The user IDs are plain Integers that stay 0 until set.
    ''' </summary>
    Private _ModifiedByUserID As Integer

#End Region

#Region " Properties "

    Public Property TreeWorkGUID() As System.Nullable(Of System.Guid)
        Get
            Return _TreeWorkGUID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
            ' Nullable Equals treats two unset values as equal and unset versus set as different,
            ' which VB's = would not, since = on nullables yields Nothing when either side is
            ' empty.
            If _TreeWorkGUID.Equals(value) Then Exit Property
            _TreeWorkGUID = value
            OnPropertyChanged("TreeWorkGUID")
        End Set
    End Property
    Public Property TreeSurveyID() As Integer
        Get
            Return _TreeSurveyID
        End Get
        Set(ByVal value As Integer)
            If _TreeSurveyID = value Then Exit Property
            _TreeSurveyID = value
            OnPropertyChanged("TreeSurveyID")
        End Set
    End Property
    Public Property TreeSurveyGUID() As System.Nullable(Of System.Guid)
        Get
            Return _TreeSurveyGUID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
            If _TreeSurveyGUID.Equals(value) Then Exit Property
            _TreeSurveyGUID = value
            OnPropertyChanged("TreeSurveyGUID")
        End Set
    End Property
    Public Property TreeNo() As System.Nullable(Of Double)
        Get
            Return _TreeNo
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            ' For a nullable Double, Equals compares exact values, so 3 and 3.0000001 count as
            ' different and notify.
            If _TreeNo.Equals(value) Then Exit Property
            _TreeNo = value
            OnPropertyChanged("TreeNo")
        End Set
    End Property
    Public Property WorkPriorityID() As System.Nullable(Of Integer)
        Get
            Return _WorkPriorityID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If _WorkPriorityID.Equals(value) Then Exit Property
            _WorkPriorityID = value
            OnPropertyChanged("WorkPriorityID")
        End Set
    End Property
    ''' <summary>
    ''' A required-by date of Nothing means none is set; no setter here orders this date against the
    ''' start or completion dates.
    ''' </summary>
    Public Property WorkRequiredByDate() As System.Nullable(Of Date)
        Get
            Return _WorkRequiredByDate
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            If _WorkRequiredByDate.Equals(value) Then Exit Property
            _WorkRequiredByDate = value
            OnPropertyChanged("WorkRequiredByDate")
        End Set
    End Property
    Public Property AgreedStartDate() As System.Nullable(Of Date)
        Get
            Return _AgreedStartDate
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            If _AgreedStartDate.Equals(value) Then Exit Property
            _AgreedStartDate = value
            OnPropertyChanged("AgreedStartDate")
        End Set
    End Property
    Public Property ActualStartDate() As System.Nullable(Of Date)
        Get
            Return _ActualStartDate
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            If _ActualStartDate.Equals(value) Then Exit Property
            _ActualStartDate = value
            OnPropertyChanged("ActualStartDate")
        End Set
    End Property
    Public Property WorkCompletedDate() As System.Nullable(Of Date)
        Get
            Return _WorkCompletedDate
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            If _WorkCompletedDate.Equals(value) Then Exit Property
            _WorkCompletedDate = value
            OnPropertyChanged("WorkCompletedDate")
        End Set
    End Property
    Public Property ContractorID() As System.Nullable(Of Integer)
        Get
            Return _ContractorID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If _ContractorID.Equals(value) Then Exit Property
            _ContractorID = value
            OnPropertyChanged("ContractorID")
        End Set
    End Property
    Public Property WorkID() As System.Nullable(Of Integer)
        Get
            Return _WorkID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If _WorkID.Equals(value) Then Exit Property
            _WorkID = value
            OnPropertyChanged("WorkID")
        End Set
    End Property
    Public Property WorkOptionID() As Nullable(Of Integer)
        Get
            Return _WorkOptionID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If _WorkOptionID.Equals(value) Then Exit Property
            _WorkOptionID = value
            OnPropertyChanged("WorkOptionID")
        End Set
    End Property
    Public Property WorkSubOption1ID() As Nullable(Of Integer)
        Get
            Return _WorkSubOption1ID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If _WorkSubOption1ID.Equals(value) Then Exit Property
            _WorkSubOption1ID = value
            OnPropertyChanged("WorkSubOption1ID")
        End Set
    End Property
    Public Property WorkSubOption2ID() As Nullable(Of Integer)
        Get
            Return _WorkSubOption2ID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If _WorkSubOption2ID.Equals(value) Then Exit Property
            _WorkSubOption2ID = value
            OnPropertyChanged("WorkSubOption2ID")
        End Set
    End Property
    Public Property WorkDistance() As System.Nullable(Of Double)
        Get
            Return _WorkDistance
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            If _WorkDistance.Equals(value) Then Exit Property
            _WorkDistance = value
            OnPropertyChanged("WorkDistance")
        End Set
    End Property
    Public Property EstimatedTimeHours() As System.TimeSpan
        Get
            Return _EstimatedTimeHours
        End Get
        Set(ByVal value As System.TimeSpan)
            ' TimeSpan.Equals compares ticks, so two durations of the same length are equal
            ' however they were built.
            If _EstimatedTimeHours.Equals(value) Then Exit Property
            _EstimatedTimeHours = value
            OnPropertyChanged("EstimatedTimeHours")
        End Set
    End Property
    Public Property EstimatedCost() As System.Nullable(Of Double)
        Get
            Return _EstimatedCost
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            If _EstimatedCost.Equals(value) Then Exit Property
            _EstimatedCost = value
            OnPropertyChanged("EstimatedCost")
        End Set
    End Property
    Public Property ActualTimeHours() As System.TimeSpan
        Get
            Return _ActualTimeHours
        End Get
        Set(ByVal value As System.TimeSpan)
            If _ActualTimeHours.Equals(value) Then Exit Property
            _ActualTimeHours = value
            OnPropertyChanged("ActualTimeHours")
        End Set
    End Property
    Public Property WorksComments() As String
        Get
            Return _WorksComments
        End Get
        Set(ByVal value As String)
            If _WorksComments = value Then Exit Property
            _WorksComments = value
            OnPropertyChanged("WorksComments")
        End Set
    End Property
    Public Property CompletionComments() As String
        Get
            Return _CompletionComments
        End Get
        Set(ByVal value As String)
            If _CompletionComments = value Then Exit Property
            _CompletionComments = value
            OnPropertyChanged("CompletionComments")
        End Set
    End Property
    Public Property WorkPurposeID() As System.Nullable(Of Integer)
        Get
            Return _WorkPurposeID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If _WorkPurposeID.Equals(value) Then Exit Property
            _WorkPurposeID = value
            OnPropertyChanged("WorkPurposeID")
        End Set
    End Property
    Public Property WorkStatusID() As System.Nullable(Of Integer)
        Get
            Return _WorkStatusID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If _WorkStatusID.Equals(value) Then Exit Property
            _WorkStatusID = value
            OnPropertyChanged("WorkStatusID")
        End Set
    End Property
    Public Property WorkRecommendedStartID() As System.Nullable(Of Integer)
        Get
            Return _WorkRecommendedStartID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If _WorkRecommendedStartID.Equals(value) Then Exit Property
            _WorkRecommendedStartID = value
            OnPropertyChanged("WorkRecommendedStartID")
        End Set
    End Property
    ''' <summary>
    ''' RecommendedStartDate and WorkRecommendedStartID are stored independently; this class does
    ''' not compute one from the other.
    ''' </summary>
    Public Property RecommendedStartDate() As System.Nullable(Of Date)
        Get
            Return _RecommendedStartDate
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            If _RecommendedStartDate.Equals(value) Then Exit Property
            _RecommendedStartDate = value
            OnPropertyChanged("RecommendedStartDate")
        End Set
    End Property
    Public Property IsFixedTimeCharge() As Boolean
        Get
            Return _IsFixedTimeCharge
        End Get
        Set(ByVal value As Boolean)
            If _IsFixedTimeCharge = value Then Exit Property
            _IsFixedTimeCharge = value
            OnPropertyChanged("IsFixedTimeCharge")
        End Set
    End Property
    Public Property FixedTimeCharge() As System.Nullable(Of Double)
        Get
            Return _FixedTimeCharge
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            If _FixedTimeCharge.Equals(value) Then Exit Property
            _FixedTimeCharge = value
            OnPropertyChanged("FixedTimeCharge")
        End Set
    End Property
    Public Property ExpensesNotes() As String
        Get
            Return _ExpensesNotes
        End Get
        Set(ByVal value As String)
            If _ExpensesNotes = value Then Exit Property
            _ExpensesNotes = value
            OnPropertyChanged("ExpensesNotes")
        End Set
    End Property
    Public Property EstimatedExpenseCosts() As System.Nullable(Of Double)
        Get
            Return _EstimatedExpenseCosts
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            If _EstimatedExpenseCosts.Equals(value) Then Exit Property
            _EstimatedExpenseCosts = value
            OnPropertyChanged("EstimatedExpenseCosts")
        End Set
    End Property
    Public Property ActualExpenseCosts() As System.Nullable(Of Double)
        Get
            Return _ActualExpenseCosts
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            If _ActualExpenseCosts.Equals(value) Then Exit Property
            _ActualExpenseCosts = value
            OnPropertyChanged("ActualExpenseCosts")
        End Set
    End Property
    Public Property ExpenseCharge() As System.Nullable(Of Double)
        Get
            Return _ExpenseCharge
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            If _ExpenseCharge.Equals(value) Then Exit Property
            _ExpenseCharge = value
            OnPropertyChanged("ExpenseCharge")
        End Set
    End Property
    Public Property WorkRepeatOptionID() As Nullable(Of Integer)
        Get
            Return _WorkRepeatOptionID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If _WorkRepeatOptionID.Equals(value) Then Exit Property
            _WorkRepeatOptionID = value
            OnPropertyChanged("WorkRepeatOptionID")
        End Set
    End Property
    Public Property PurchaseOrderReference() As String
        Get
            Return _PurchaseOrderReference
        End Get
        Set(ByVal value As String)
            If _PurchaseOrderReference = value Then Exit Property
            ' The only setter in this class that calls ValidateText, with bounds 0 and 100. It
            ' runs after the equality short-circuit and before the field is assigned, so an
            ' unchanged value skips validation.
            Validation.ValidateText(value, "Purchase Order Reference", 0, 100)
            _PurchaseOrderReference = value
            OnPropertyChanged("PurchaseOrderReference")
        End Set
    End Property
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
    Public Property TS() As Byte()
        Get
            Return _TS
        End Get
        Set(ByVal value As Byte())
            ' Exits only when CompareByteArray returns 0; any other result, including whatever it
            ' returns when one side is Nothing, stores the new array and notifies.
            If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
            _TS = value
            OnPropertyChanged("TS")
        End Set
    End Property
    Public Property CreatedDate() As Date
        Get
            Return _CreatedDate
        End Get
        Set(ByVal value As Date)
            ' Date.Compare looks only at ticks and ignores DateTimeKind, so a local and a UTC
            ' value with the same ticks count as equal and do not notify.
            If Date.Compare(_CreatedDate, value) = 0 Then Exit Property
            _CreatedDate = value
            OnPropertyChanged("CreatedDate")
        End Set
    End Property
    Public Property CreatedByUserID() As Integer
        Get
            Return _CreatedByUserID
        End Get
        Set(ByVal value As Integer)
            If _CreatedByUserID = value Then Exit Property
            _CreatedByUserID = value
            OnPropertyChanged("CreatedByUserID")
        End Set
    End Property
    Public Property ModifiedDate() As Date
        Get
            Return _ModifiedDate
        End Get
        Set(ByVal value As Date)
            If Date.Compare(_ModifiedDate, value) = 0 Then Exit Property
            _ModifiedDate = value
            OnPropertyChanged("ModifiedDate")
        End Set
    End Property
    Public Property ModifiedByUserID() As Integer
        Get
            Return _ModifiedByUserID
        End Get
        Set(ByVal value As Integer)
            If _ModifiedByUserID = value Then Exit Property
            _ModifiedByUserID = value
            OnPropertyChanged("ModifiedByUserID")
        End Set
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Only forwards the survey to the base class; none of the fields above are derived from it, so
    ''' TreeSurveyID and TreeSurveyGUID stay at their defaults until set.
    ''' </summary>
    Public Sub New(ByVal treeSurvey As TreeSurvey)
        MyBase.New(treeSurvey)
    End Sub

#End Region

#Region " Conversion Methods "

    Public Function GetAPIModel() As webApi.TreeWork
        ' Builds a fresh transfer object on every call and fills every field from the matching
        ' property, in the same order SetAPIModel reads them back.
        Dim _api As New webApi.TreeWork
        _api.id = Me.ID
        _api.treeWorkGUID = Me.TreeWorkGUID
        _api.treeSurveyID = Me.TreeSurveyID
        _api.treeSurveyGUID = Me.TreeSurveyGUID
        ' Carries the Double tree number unchanged, including an empty value.
        _api.treeNo = Me.TreeNo
        _api.workPriorityID = Me.WorkPriorityID
        _api.workRequiredByDate = Me.WorkRequiredByDate
        _api.agreedStartDate = Me.AgreedStartDate
        _api.actualStartDate = Me.ActualStartDate
        _api.workCompletedDate = Me.WorkCompletedDate
        _api.contractorID = Me.ContractorID
        _api.workID = Me.WorkID
        _api.workOptionID = Me.WorkOptionID
        _api.workSubOption1ID = Me.WorkSubOption1ID
        _api.workSubOption2ID = Me.WorkSubOption2ID
        _api.workDistance = Me.WorkDistance
        _api.estimatedTimeHours = Me.EstimatedTimeHours
        _api.estimatedCost = Me.EstimatedCost
        _api.actualTimeHours = Me.ActualTimeHours
        _api.worksComments = Me.WorksComments
        _api.completionComments = Me.CompletionComments
        _api.workPurposeID = Me.WorkPurposeID
        _api.workStatusID = Me.WorkStatusID
        _api.workRecommendedStartID = Me.WorkRecommendedStartID
        _api.recommendedStartDate = Me.RecommendedStartDate
        _api.isFixedTimeCharge = Me.IsFixedTimeCharge
        _api.fixedTimeCharge = Me.FixedTimeCharge
        _api.expensesNotes = Me.ExpensesNotes
        _api.estimatedExpenseCosts = Me.EstimatedExpenseCosts
        _api.actualExpenseCosts = Me.ActualExpenseCosts
        _api.expenseCharge = Me.ExpenseCharge
        _api.workRepeatOptionID = Me.WorkRepeatOptionID
        _api.purchaseOrderReference = Me.PurchaseOrderReference
        _api.isDeleted = Me.IsDeleted
        _api.tS = Me.TS
        _api.createdDate = Me.CreatedDate
        _api.createdByUserID = Me.CreatedByUserID
        _api.modifiedDate = Me.ModifiedDate
        _api.modifiedByUserID = Me.ModifiedByUserID

        Return _api
    End Function
    Public Shared Function SetAPIModel(ByVal api As webApi.TreeWork, ByVal treeSurvey As TreeSurvey) As TreeWork

        ' Creates a TreeWork bound to the given survey and fills it via the overload below, so
        ' both entry points share one mapping.
        Dim _itm As New TreeWork(treeSurvey)
        Return SetAPIModel(api, _itm)

    End Function
    Public Shared Function SetAPIModel(ByVal api As webApi.TreeWork, ByVal itm As TreeWork) As TreeWork

        ' Values go through the setters, so each plain field that differs from the item's current
        ' value raises a change notification; refreshing an item from an identical record fires
        ' none for these fields.
        itm.ID = api.id
        itm.TreeWorkGUID = api.treeWorkGUID
        itm.TreeSurveyID = api.treeSurveyID
        itm.TreeSurveyGUID = api.treeSurveyGUID
        itm.TreeNo = api.treeNo
        itm.WorkPriorityID = api.workPriorityID
        itm.WorkRequiredByDate = api.workRequiredByDate
        itm.AgreedStartDate = api.agreedStartDate
        itm.ActualStartDate = api.actualStartDate
        itm.WorkCompletedDate = api.workCompletedDate
        itm.ContractorID = api.contractorID
        itm.WorkID = api.workID
        itm.WorkOptionID = api.workOptionID
        itm.WorkSubOption1ID = api.workSubOption1ID
        itm.WorkSubOption2ID = api.workSubOption2ID
        ' The Work and WorkOption setters build the option and sub-option lookups from these IDs.
        itm.Work = itm.Work
        ' WorkOption is reassigned after Work, in the same order as the IDs above.
        itm.WorkOption = itm.WorkOption
        itm.WorkDistance = api.workDistance
        itm.EstimatedTimeHours = api.estimatedTimeHours
        itm.EstimatedCost = api.estimatedCost
        itm.ActualTimeHours = api.actualTimeHours
        itm.WorksComments = api.worksComments
        itm.CompletionComments = api.completionComments
        itm.WorkPurposeID = api.workPurposeID
        itm.WorkStatusID = api.workStatusID
        itm.WorkRecommendedStartID = api.workRecommendedStartID
        itm.RecommendedStartDate = api.recommendedStartDate
        ' The flag is set before the amount, but neither setter checks the other, so the order
        ' here carries no rule.
        itm.IsFixedTimeCharge = api.isFixedTimeCharge
        itm.FixedTimeCharge = api.fixedTimeCharge
        itm.ExpensesNotes = api.expensesNotes
        itm.EstimatedExpenseCosts = api.estimatedExpenseCosts
        itm.ActualExpenseCosts = api.actualExpenseCosts
        itm.ExpenseCharge = api.expenseCharge
        itm.WorkRepeatOptionID = api.workRepeatOptionID
        itm.PurchaseOrderReference = api.purchaseOrderReference
        ' IsDeleted is copied like any other field; this method does not remove or hide a deleted
        ' item.
        itm.IsDeleted = api.isDeleted
        ' The record's TS array replaces whatever the item held whenever CompareByteArray reports
        ' a difference.
        itm.TS = api.tS
        ' Overwrites the construction-time Now default of the audit dates with the values from the
        ' record.
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID

        ' The item returned is the same instance that was passed in, now holding the record's
        ' values.
        Return itm

    End Function

#End Region

    Public MustInherit Class Collection
        Inherits TreeItemCollection(Of TreeWork)

        ''' <summary>
        ''' Like each work item, the collection is constructed from the owning survey and passes it
        ''' to TreeItemCollection of TreeWork.
        ''' </summary>
        Public Sub New(ByVal treeSurvey As TreeSurvey)
            MyBase.New(treeSurvey)
        End Sub

    End Class

End Class
End Namespace
