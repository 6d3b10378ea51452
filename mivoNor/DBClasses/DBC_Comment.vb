' Defines an abstract comment class on IQStaticItem with a short name, description, key, an
' integer type flag, and two free-text type fields, plus default and deleted flags, TS and audit
' fields. Setters return early on unchanged values, length-check the five text fields and raise
' OnPropertyChanged otherwise. TS is compared through Validation.CompareByteArray rather than =.
' GetAPIModel copies ID and all thirteen fields into a new webApi.Comment. SetAPIModel copies them
' back through the setters, into a new Comment or one the caller passes.
Imports mivoNor.webApi

Namespace DBClasses
Public MustInherit Class DBC_Comment : Inherits IQStaticItem

#Region "Declarations" '******************************************************************************************************

   Private _CommentShortName As String = ""
   Private _CommentDescription As String = ""
   Private _CommentKey As String = ""
   ''' <summary>
   ''' Starts at 1 for a new instance; its setter applies no range check, so any integer is stored.
   ''' </summary>
   Private _CommentTypeFlag As Integer = 1
   ''' <summary>
   ''' CommentTypes and SurveyTypes are plain strings with bounds 0 and 1000 in their setters; this
   ''' class does not parse them.
   ''' </summary>
   Private _CommentTypes As String = ""
   Private _SurveyTypes As String = ""
   Private _IsDefault As Boolean
   Private _IsDeleted As Boolean
   Private _TS() As System.Byte
   Private _CreatedDate As Date = Now
   ''' <summary>
   ''' User numbers default to 1 and both dates to the local time of construction.
   ''' </summary>
   Private _CreatedByUserID As Integer = 1
   Private _ModifiedDate As Date = Now
   Private _ModifiedByUserID As Integer = 1

#End Region '****************************************************************************************************************

#Region "Properties" '********************************************************************************************************

   Public Property CommentShortName() As String
      Get
         Return _CommentShortName
      End Get
      Set(ByVal Value As String)
         If _CommentShortName = Value Then Return ' no change
         Validation.ValidateText(Value, "Comment Short Name", 0, 50)
         _CommentShortName = Value
         OnPropertyChanged("CommentShortName")
      End Set
   End Property

   Public Property CommentDescription() As String
      Get
         Return _CommentDescription
      End Get
      Set(ByVal Value As String)
         If _CommentDescription = Value Then Return ' no change
         ' The description has bounds 0 and 400, wider than the 100 used for descriptions in the
         ' Attribute, BatRoostPotential and Category classes.
         Validation.ValidateText(Value, "Comment Description", 0, 400)
         _CommentDescription = Value
         OnPropertyChanged("CommentDescription")
      End Set
   End Property
   Public Property CommentKey() As String
      Get
         Return _CommentKey
      End Get
      Set(ByVal Value As String)
         If _CommentKey = Value Then Return ' no change
         Validation.ValidateText(Value, "Comment Key", 0, 50)
         _CommentKey = Value
         OnPropertyChanged("CommentKey")
      End Set
   End Property
   Public Property CommentTypeFlag() As Integer
      Get
         Return _CommentTypeFlag
      End Get
      Set(ByVal Value As Integer)
         If _CommentTypeFlag = Value Then Return ' no change
         _CommentTypeFlag = Value
         OnPropertyChanged("CommentTypeFlag")
      End Set
   End Property

   Public Property CommentTypes() As String
      Get
         Return _CommentTypes
      End Get
      Set(ByVal Value As String)
         If _CommentTypes = Value Then Return ' no change
         Validation.ValidateText(Value, "Comment Types", 0, 1000)
         _CommentTypes = Value
         OnPropertyChanged("CommentTypes")
      End Set
   End Property
   Public Property SurveyTypes() As String
      Get
         Return _SurveyTypes
      End Get
      Set(ByVal Value As String)
         If _SurveyTypes = Value Then Return ' no change
         Validation.ValidateText(Value, "Survey Types", 0, 1000)
         _SurveyTypes = Value
         OnPropertyChanged("SurveyTypes")
      End Set
   End Property

   ''' <summary>
   ''' Overrides the base flag, so base-typed callers read and write this field and get the
   ''' notification.
   ''' </summary>
   Public Overrides Property IsDefault() As Boolean
      Get
         Return _IsDefault
      End Get
      Set(ByVal Value As Boolean)
         If _IsDefault = Value Then Return ' no change
         _IsDefault = Value
         OnPropertyChanged("IsDefault")
      End Set
   End Property
   Public Overrides Property IsDeleted() As Boolean
      Get
         Return _IsDeleted
      End Get
      Set(ByVal Value As Boolean)
         If _IsDeleted = Value Then Return ' no change
         _IsDeleted = Value
         OnPropertyChanged("IsDeleted")
      End Set
   End Property

   Public Property TS() As System.Byte()
      Get
         Return _TS
      End Get
      Set(ByVal Value As System.Byte())
         ' A CompareByteArray result of 0 means the contents match, so nothing is stored or
         ' raised.
         If Validation.CompareByteArray(_TS, Value) = 0 Then Return ' no change
         _TS = Value
         OnPropertyChanged("TS")
      End Set
   End Property
   Public Property CreatedDate() As Date
      Get
         Return _CreatedDate
      End Get
      Set(ByVal Value As Date)
         If _CreatedDate = Value Then Return ' no change
         _CreatedDate = Value
         OnPropertyChanged("CreatedDate")
      End Set
   End Property
   Public Property CreatedByUserID() As Integer
      Get
         Return _CreatedByUserID
      End Get
      Set(ByVal Value As Integer)
         If _CreatedByUserID = Value Then Return ' no change
         _CreatedByUserID = Value
         OnPropertyChanged("CreatedByUserID")
      End Set
   End Property
   Public Property ModifiedDate() As Date
      Get
         Return _ModifiedDate
      End Get
      Set(ByVal Value As Date)
         If _ModifiedDate = Value Then Return ' no change
         _ModifiedDate = Value
         OnPropertyChanged("ModifiedDate")
      End Set
   End Property
   Public Property ModifiedByUserID() As Integer
      Get
         Return _ModifiedByUserID
      End Get
      Set(ByVal Value As Integer)
         If _ModifiedByUserID = Value Then Return ' no change
         _ModifiedByUserID = Value
         OnPropertyChanged("ModifiedByUserID")
      End Set
   End Property


#End Region '****************************************************************************************************************
#Region "API" '**************************************************************************************************************

   ''' <summary>
   ''' Copies ID and all thirteen declared fields into a new transfer object without changing this
   ''' instance.
   ''' </summary>
   Public Function GetAPIModel() As mivoNor.webApi.Comment
      Dim api = New mivoNor.webApi.Comment()

      api.id = Me.ID
      api.commentShortName = Me.CommentShortName
      api.commentDescription = Me.CommentDescription
      api.commentKey = Me.CommentKey
      api.commentTypeFlag = Me.CommentTypeFlag
      api.commentTypes = Me.CommentTypes
      api.surveyTypes = Me.SurveyTypes
      api.isDefault = Me.IsDefault
      api.isDeleted = Me.IsDeleted
      api.tS = Me.TS
      api.createdDate = Me.CreatedDate
      api.createdByUserID = Me.CreatedByUserID
      api.modifiedDate = Me.ModifiedDate
      api.modifiedByUserID = Me.ModifiedByUserID

      Return api
   End Function
   ''' <summary>
   ''' Creates a new concrete Comment and delegates to the two-argument overload.
   ''' </summary>
   Public Shared Function SetAPIModel(
    ByVal api As mivoNor.webApi.Comment
    ) As Comment
      Dim itm As Comment = New Comment
		Return SetAPIModel(api, itm)
   End Function
   Public Shared Function SetAPIModel(
   ByVal api As mivoNor.webApi.Comment, ByVal itm As Comment
   ) As Comment
      ' ID is set first, then the five text fields are checked in order (short name, description,
      ' key, CommentTypes, SurveyTypes), with CommentTypeFlag assigned between key and
      ' CommentTypes.
      itm.ID = api.id
      itm.CommentShortName = api.commentShortName
      itm.CommentDescription = api.commentDescription
      itm.CommentKey = api.commentKey
      itm.CommentTypeFlag = api.commentTypeFlag
      itm.CommentTypes = api.commentTypes
      itm.SurveyTypes = api.surveyTypes
      itm.IsDefault = api.isDefault
      itm.IsDeleted = api.isDeleted
      itm.TS = api.tS
      itm.CreatedDate = api.createdDate
      itm.CreatedByUserID = api.createdByUserID
      itm.ModifiedDate = api.modifiedDate
      itm.ModifiedByUserID = api.modifiedByUserID

      ' Returns the same itm that was passed in, now filled.
      Return itm
   End Function

#End Region ' ***


#Region "Collection Class" '*************************************************************************************************

   ''' <summary>
   ''' Empty abstract collection typed over the concrete Comment.
   ''' </summary>
   MustInherit Class Collection : Inherits IQStaticItem.Collection(Of Comment)
   End Class

#End Region ' *

End Class
End Namespace
