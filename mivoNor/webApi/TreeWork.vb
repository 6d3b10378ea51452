' Holds one tree work record as a plain data object. Each public property reads and writes its own
' private backing field with no validation, conversion or side effect, so values come back exactly
' as they were set. The class extends IQItem and nests a Collection type bound to TreeWork, so
' lists of records get whatever behaviour the generic IQItem.Collection provides. The constructor
' gives each new instance an empty TreeWorkComment.Collection, which is the only field that starts
' with a non-default value. Most fields are Nullable so an unset value reads as Nothing, while the
' Integer, Date, Boolean and TimeSpan fields fall back to their type defaults.
Imports mivoNor.webApi

Namespace webApi
    Public Class TreeWork
        Inherits IQItem
        ''' <summary>
        ''' Runs after the implicit call to the IQItem base constructor. Creating the comments
        ''' collection here means code that reads comments on a freshly built record gets an empty
        ''' collection rather than Nothing.
        ''' </summary>
        Public Sub New()

            comments = New TreeWorkComment.Collection()


        End Sub

        ''' <summary>
        ''' Nothing until assigned, so HasValue is False on a new instance; reading Value on an
        ''' empty Nullable throws InvalidOperationException, so callers must check HasValue first.
        ''' </summary>
        Public Property treeWorkGUID() As System.Nullable(Of System.Guid)
            Get
                Return _treeWorkGUID
            End Get
            Set(value As System.Nullable(Of System.Guid))
                _treeWorkGUID = value
            End Set
        End Property
        Private _treeWorkGUID As System.Nullable(Of System.Guid)

        ''' <summary>
        ''' Unlike the nullable keys, this is a plain Integer: a record never given a survey reads
        ''' 0, which can't be told apart from an explicit 0. treeSurveyGUID beside it is
        ''' independent, and setting one neither fills nor checks the other.
        ''' </summary>
        Public Property treeSurveyID() As Integer
            Get
                Return _treeSurveyID
            End Get
            Set(value As Integer)
                _treeSurveyID = value
            End Set
        End Property
        Private _treeSurveyID As Integer

        Public Property treeSurveyGUID() As System.Nullable(Of System.Guid)
            Get
                Return _treeSurveyGUID
            End Get
            Set(value As System.Nullable(Of System.Guid))
                _treeSurveyGUID = value
            End Set
        End Property
        Private _treeSurveyGUID As System.Nullable(Of System.Guid)

        ''' <summary>
        ''' Held as a nullable Double rather than an integer, so a number such as 12.5 round-trips
        ''' unchanged, and equality between two values follows floating-point rules.
        ''' </summary>
        Public Property treeNo() As System.Nullable(Of Double)
            Get
                Return _treeNo
            End Get
            Set(value As System.Nullable(Of Double))
                _treeNo = value
            End Set
        End Property
        Private _treeNo As System.Nullable(Of Double)

        Public Property workPriorityID() As System.Nullable(Of Integer)
            Get
                Return _workPriorityID
            End Get
            Set(value As System.Nullable(Of Integer))
                _workPriorityID = value
            End Set
        End Property
        Private _workPriorityID As System.Nullable(Of Integer)

        ''' <summary>
        ''' The required-by, agreed start, actual start, completed and recommended start dates are
        ''' stored separately, and no setter checks their order, so a completed date earlier than
        ''' the start date is kept as given.
        ''' </summary>
        Public Property workRequiredByDate() As System.Nullable(Of Date)
            Get
                Return _workRequiredByDate
            End Get
            Set(value As System.Nullable(Of Date))
                _workRequiredByDate = value
            End Set
        End Property
        Private _workRequiredByDate As System.Nullable(Of Date)

        Public Property agreedStartDate() As System.Nullable(Of Date)
            Get
                Return _agreedStartDate
            End Get
            Set(value As System.Nullable(Of Date))
                _agreedStartDate = value
            End Set
        End Property
        Private _agreedStartDate As System.Nullable(Of Date)

        Public Property actualStartDate() As System.Nullable(Of Date)
            Get
                Return _actualStartDate
            End Get
            Set(value As System.Nullable(Of Date))
                _actualStartDate = value
            End Set
        End Property
        Private _actualStartDate As System.Nullable(Of Date)

        Public Property workCompletedDate() As System.Nullable(Of Date)
            Get
                Return _workCompletedDate
            End Get
            Set(value As System.Nullable(Of Date))
                _workCompletedDate = value
            End Set
        End Property
        Private _workCompletedDate As System.Nullable(Of Date)

        ''' <summary>
        ''' The ID properties hold raw integer keys only; no lookup or existence check happens here,
        ''' so an ID that matches nothing is stored as readily as a valid one.
        ''' </summary>
        Public Property contractorID() As System.Nullable(Of Integer)
            Get
                Return _contractorID
            End Get
            Set(value As System.Nullable(Of Integer))
                _contractorID = value
            End Set
        End Property
        Private _contractorID As System.Nullable(Of Integer)

        Public Property workID() As System.Nullable(Of Integer)
            Get
                Return _workID
            End Get
            Set(value As System.Nullable(Of Integer))
                _workID = value
            End Set
        End Property
        Private _workID As System.Nullable(Of Integer)

        Public Property workOptionID() As System.Nullable(Of Integer)
            Get
                Return _workOptionID
            End Get
            Set(value As System.Nullable(Of Integer))
                _workOptionID = value
            End Set
        End Property
        Private _workOptionID As System.Nullable(Of Integer)

        ''' <summary>
        ''' workOptionID and the two sub-option IDs are independent values; setting workOptionID
        ''' does not clear or validate the sub-options, so stale sub-option values remain unless the
        ''' caller clears them.
        ''' </summary>
        Public Property workSubOption1ID() As System.Nullable(Of Integer)
            Get
                Return _workSubOption1ID
            End Get
            Set(value As System.Nullable(Of Integer))
                _workSubOption1ID = value
            End Set
        End Property
        Private _workSubOption1ID As System.Nullable(Of Integer)

        Public Property workSubOption2ID() As System.Nullable(Of Integer)
            Get
                Return _workSubOption2ID
            End Get
            Set(value As System.Nullable(Of Integer))
                _workSubOption2ID = value
            End Set
        End Property
        Private _workSubOption2ID As System.Nullable(Of Integer)

        Public Property workDistance() As System.Nullable(Of Double)
            Get
                Return _workDistance
            End Get
            Set(value As System.Nullable(Of Double))
                _workDistance = value
            End Set
        End Property
        Private _workDistance As System.Nullable(Of Double)

        ''' <summary>
        ''' Despite the name, this is a TimeSpan, not a number of hours: 1.5 hours is stored as
        ''' TimeSpan.FromHours(1.5) and reads back through TotalHours as 1.5, while the Hours
        ''' component alone gives 1. It is not nullable, so an unset estimate reads TimeSpan.Zero.
        ''' </summary>
        Public Property estimatedTimeHours() As System.TimeSpan
            Get
                Return _estimatedTimeHours
            End Get
            Set(value As System.TimeSpan)
                _estimatedTimeHours = value
            End Set
        End Property
        Private _estimatedTimeHours As System.TimeSpan

        Public Property estimatedCost() As System.Nullable(Of Double)
            Get
                Return _estimatedCost
            End Get
            Set(value As System.Nullable(Of Double))
                _estimatedCost = value
            End Set
        End Property
        Private _estimatedCost As System.Nullable(Of Double)

        ''' <summary>
        ''' Same TimeSpan handling as estimatedTimeHours; a zero value can't be told apart from one
        ''' that was never recorded.
        ''' </summary>
        Public Property actualTimeHours() As System.TimeSpan
            Get
                Return _actualTimeHours
            End Get
            Set(value As System.TimeSpan)
                _actualTimeHours = value
            End Set
        End Property
        Private _actualTimeHours As System.TimeSpan

        ''' <summary>
        ''' The String fields start as Nothing, not as an empty string, so callers need a null check
        ''' before calling string methods on them.
        ''' </summary>
        Public Property worksComments() As String
            Get
                Return _worksComments
            End Get
            Set(value As String)
                _worksComments = value
            End Set
        End Property
        Private _worksComments As String

        Public Property completionComments() As String
            Get
                Return _completionComments
            End Get
            Set(value As String)
                _completionComments = value
            End Set
        End Property
        Private _completionComments As String

        Public Property workPurposeID() As System.Nullable(Of Integer)
            Get
                Return _workPurposeID
            End Get
            Set(value As System.Nullable(Of Integer))
                _workPurposeID = value
            End Set
        End Property
        Private _workPurposeID As System.Nullable(Of Integer)

        Public Property workStatusID() As System.Nullable(Of Integer)
            Get
                Return _workStatusID
            End Get
            Set(value As System.Nullable(Of Integer))
                _workStatusID = value
            End Set
        End Property
        Private _workStatusID As System.Nullable(Of Integer)

        Public Property workRecommendedStartID() As System.Nullable(Of Integer)
            Get
                Return _workRecommendedStartID
            End Get
            Set(value As System.Nullable(Of Integer))
                _workRecommendedStartID = value
            End Set
        End Property
        Private _workRecommendedStartID As System.Nullable(Of Integer)

        ''' <summary>
        ''' Stored independently of workRecommendedStartID; setting either one does not compute or
        ''' clear the other.
        ''' </summary>
        Public Property recommendedStartDate() As System.Nullable(Of Date)
            Get
                Return _recommendedStartDate
            End Get
            Set(value As System.Nullable(Of Date))
                _recommendedStartDate = value
            End Set
        End Property
        Private _recommendedStartDate As System.Nullable(Of Date)

        ''' <summary>
        ''' The flag and fixedTimeCharge are stored separately: setting the flag to True leaves
        ''' fixedTimeCharge as Nothing until it is assigned, and clearing the flag keeps any earlier
        ''' amount.
        ''' </summary>
        Public Property isFixedTimeCharge() As Boolean
            Get
                Return _isFixedTimeCharge
            End Get
            Set(value As Boolean)
                _isFixedTimeCharge = value
            End Set
        End Property
        Private _isFixedTimeCharge As Boolean

        Public Property fixedTimeCharge() As System.Nullable(Of Double)
            Get
                Return _fixedTimeCharge
            End Get
            Set(value As System.Nullable(Of Double))
                _fixedTimeCharge = value
            End Set
        End Property
        Private _fixedTimeCharge As System.Nullable(Of Double)

        Public Property expensesNotes() As String
            Get
                Return _expensesNotes
            End Get
            Set(value As String)
                _expensesNotes = value
            End Set
        End Property
        Private _expensesNotes As String

        ''' <summary>
        ''' Estimated, actual and charged expense amounts are separate nullable values; nothing here
        ''' derives expenseCharge from the costs or rejects negative amounts.
        ''' </summary>
        Public Property estimatedExpenseCosts() As System.Nullable(Of Double)
            Get
                Return _estimatedExpenseCosts
            End Get
            Set(value As System.Nullable(Of Double))
                _estimatedExpenseCosts = value
            End Set
        End Property
        Private _estimatedExpenseCosts As System.Nullable(Of Double)

        Public Property actualExpenseCosts() As System.Nullable(Of Double)
            Get
                Return _actualExpenseCosts
            End Get
            Set(value As System.Nullable(Of Double))
                _actualExpenseCosts = value
            End Set
        End Property
        Private _actualExpenseCosts As System.Nullable(Of Double)

        Public Property expenseCharge() As System.Nullable(Of Double)
            Get
                Return _expenseCharge
            End Get
            Set(value As System.Nullable(Of Double))
                _expenseCharge = value
            End Set
        End Property
        Private _expenseCharge As System.Nullable(Of Double)

        Public Property workRepeatOptionID() As System.Nullable(Of Integer)
            Get
                Return _workRepeatOptionID
            End Get
            Set(value As System.Nullable(Of Integer))
                _workRepeatOptionID = value
            End Set
        End Property
        Private _workRepeatOptionID As System.Nullable(Of Integer)

        Public Property purchaseOrderReference() As String
            Get
                Return _purchaseOrderReference
            End Get
            Set(value As String)
                _purchaseOrderReference = value
            End Set
        End Property
        Private _purchaseOrderReference As String

        ''' <summary>
        ''' The setter only stores the flag; nothing in this class removes the record from a
        ''' Collection or changes any other field when it becomes True.
        ''' </summary>
        Public Property isDeleted() As Boolean
            Get
                Return _isDeleted
            End Get
            Set(value As Boolean)
                _isDeleted = value
            End Set
        End Property
        Private _isDeleted As Boolean

        ''' <summary>
        ''' The getter hands back the stored array itself, not a copy, so changing its bytes through
        ''' any reference alters this record's value too; it is Nothing until assigned.
        ''' </summary>
        Public Property tS() As Byte()
            Get
                Return _tS
            End Get
            Set(value As Byte())
                _tS = value
            End Set
        End Property
        Private _tS As Byte()

        ''' <summary>
        ''' Not nullable: an instance whose created or modified fields were never set reports
        ''' Date.MinValue and user ID 0. Nothing in this class stamps these values, and changing
        ''' other properties does not update modifiedDate or modifiedByUserID.
        ''' </summary>
        Public Property createdDate() As Date
            Get
                Return _createdDate
            End Get
            Set(value As Date)
                _createdDate = value
            End Set
        End Property
        Private _createdDate As Date

        Public Property createdByUserID() As Integer
            Get
                Return _createdByUserID
            End Get
            Set(value As Integer)
                _createdByUserID = value
            End Set
        End Property
        Private _createdByUserID As Integer

        Public Property modifiedDate() As Date
            Get
                Return _modifiedDate
            End Get
            Set(value As Date)
                _modifiedDate = value
            End Set
        End Property
        Private _modifiedDate As Date

        Public Property modifiedByUserID() As Integer
            Get
                Return _modifiedByUserID
            End Get
            Set(value As Integer)
                _modifiedByUserID = value
            End Set
        End Property
        Private _modifiedByUserID As Integer

        ''' <summary>
        ''' Changing any other property does not reset this flag, so it has to be cleared by whoever
        ''' edits the record.
        ''' </summary>
        Public Property isSaved() As Boolean
            Get
                Return _isSaved
            End Get
            Set(value As Boolean)
                _isSaved = value
            End Set
        End Property
        Private _isSaved As Boolean

        ''' <summary>
        ''' The setter replaces the whole collection reference, so an assigned collection is shared
        ''' with whoever else holds it, and Nothing is accepted.
        ''' </summary>
        Public Property comments() As TreeWorkComment.Collection
            Get
                Return _comments
            End Get
            Set(value As TreeWorkComment.Collection)
                _comments = value
            End Set
        End Property
        Private _comments As TreeWorkComment.Collection

        ''' <summary>
        ''' Adds no members of its own; it closes the generic IQItem.Collection over TreeWork, so a
        ''' TreeWork.Collection holds TreeWork items and gets all its behaviour from that base.
        ''' </summary>
        Public Class Collection
            Inherits IQItem.Collection(Of TreeWork)
        End Class

    End Class

End Namespace
