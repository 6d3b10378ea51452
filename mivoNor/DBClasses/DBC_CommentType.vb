' Holds one comment-type lookup record (short name, description, key and area), along with a
' deleted flag, TS bytes and audit values, and maps it to and from webApi.CommentType. Each of the
' four text setters first checks for an unchanged value, then calls ValidateText, then stores the
' value and raises OnPropertyChanged. The remaining setters skip validation. GetAPIModel reads the
' properties out, and SetAPIModel pushes API values back through the setters. As a result, API
' text is also validated, and each field that differs raises one notification.
Namespace DBClasses
Public MustInherit Class DBC_CommentType
    Inherits IQStaticItem

#Region "Field Variables"

    ''' <summary>
    ''' All four text fields start as "", so a freshly constructed item never returns Nothing from
    ''' these getters.
    ''' </summary>
    Private _CommentTypeShortName As String = ""
    Private _CommentTypeDescription As String = ""
    Private _CommentTypeKey As String = ""
    Private _CommentArea As String = ""
    Private _IsDeleted As Boolean
    Private _TS() As Byte
    ''' <summary>
    ''' The audit dates take Now at construction time, and both user IDs default to 1 until they are
    ''' overwritten.
    ''' </summary>
    Private _CreatedDate As DateTime = Now
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As DateTime = Now
    Private _ModifiedByUserID As Integer = 1

#End Region

#Region "Base Properties"


    Public Property CommentTypeShortName() As String
        Get
            Return _CommentTypeShortName
        End Get
        Set(ByVal value As String)
            If _CommentTypeShortName = value Then Exit Property
            ' ValidateText runs after the unchanged check and before the field is written. If it
            ' raises an exception, the old value remains and no notification fires. Re-assigning
            ' the current value skips validation entirely.
            ValidateText(value, "Comment Type Short Name", 0, 50)
            _CommentTypeShortName = value
            OnPropertyChanged("CommentTypeShortName")
        End Set
    End Property

    Public Property CommentTypeDescription() As String
        Get
            Return _CommentTypeDescription
        End Get
        Set(ByVal value As String)
            If _CommentTypeDescription = value Then Exit Property
            ValidateText(value, "Comment Type Description", 0, 100)
            _CommentTypeDescription = value
            OnPropertyChanged("CommentTypeDescription")
        End Set
    End Property

    Public Property CommentTypeKey() As String
        Get
            Return _CommentTypeKey
        End Get
        Set(ByVal value As String)
            If _CommentTypeKey = value Then Exit Property
            ValidateText(value, "Comment Type Key", 0, 50)
            _CommentTypeKey = value
            OnPropertyChanged("CommentTypeKey")
        End Set
    End Property

    Public Property CommentArea() As String
        Get
            Return _CommentArea
        End Get
        Set(ByVal value As String)
            If _CommentArea = value Then Exit Property
            ' The text setters differ only in their label and the last ValidateText argument: 50
            ' for the short name and key, 100 for the description and 10 here.
            ValidateText(value, "Comment Area", 0, 10)
            _CommentArea = value
            OnPropertyChanged("CommentArea")
        End Set
    End Property

    ''' <summary>
    ''' This override replaces the base IsDeleted, so any base logic that reads or writes it uses
    ''' _IsDeleted and its change notification.
    ''' </summary>
    Public Overrides Property IsDeleted() As Boolean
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
            ' A CompareByteArray result of 0 counts as no change, so the stored array and its
            ' notification stay untouched.
            If CompareByteArray(_TS, value) = 0 Then Exit Property
            _TS = value
            OnPropertyChanged("TS")
        End Set
    End Property

    Public Property CreatedDate() As DateTime
        Get
            Return _CreatedDate
        End Get
        Set(ByVal value As DateTime)
            If _CreatedDate = value Then Exit Property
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

    Public Property ModifiedDate() As DateTime
        Get
            Return _ModifiedDate
        End Get
        Set(ByVal value As DateTime)
            If _ModifiedDate = value Then Exit Property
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

    ''' <summary>
    ''' Copies the ID and every property into a new webApi.CommentType. Strings are taken exactly as
    ''' the getters return them, without revalidation.
    ''' </summary>
    Public Function GetAPIModel() As webApi.CommentType
        Dim api As New webApi.CommentType
        api.id = ID
        api.commentTypeShortName = CommentTypeShortName
        api.commentTypeDescription = CommentTypeDescription
        api.commentTypeKey = CommentTypeKey
        api.commentArea = CommentArea
        api.isDeleted = IsDeleted
        api.tS = TS
        api.createdDate = CreatedDate
        api.createdByUserID = CreatedByUserID
        api.modifiedDate = ModifiedDate
        api.modifiedByUserID = ModifiedByUserID
        Return api
    End Function

    ''' <summary>
    ''' Creates a new CommentType and hands it to the two-argument overload for filling.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.CommentType) As CommentType
        Dim itm As New CommentType
        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Fields are written in a fixed order, starting with ID. If ValidateText raised an exception
    ''' on, for example, CommentTypeKey, itm would keep the new ID, short name and description but
    ''' its earlier values for everything after the key.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.CommentType, ByVal itm As CommentType) As CommentType
        itm.ID = api.id
        itm.CommentTypeShortName = api.commentTypeShortName
        itm.CommentTypeDescription = api.commentTypeDescription
        itm.CommentTypeKey = api.commentTypeKey
        itm.CommentArea = api.commentArea
        itm.IsDeleted = api.isDeleted
        itm.TS = api.tS
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID
        Return itm
    End Function

    ''' <summary>
    ''' The collection base is parameterised on CommentType, the type that SetAPIModel returns.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of CommentType)

    End Class

#End Region

End Class
End Namespace
