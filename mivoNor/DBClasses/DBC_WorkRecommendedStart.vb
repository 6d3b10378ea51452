' Models one recommended-start option for work: a short name, description and key, default and
' deleted flags, a TS byte array, and creation and modification details. Setters store a value and
' raise a change notification only when it differs from the current one. Text first passes
' Validation.ValidateText, and TS is compared by Validation.CompareByteArray. GetAPIModel turns
' the item and its inherited ID into a webApi.WorkRecommendedStart. SetAPIModel takes one back
' through the same setters, so API input is validated the same way as direct edits. A nested
' abstract Collection types the list of these items.
Namespace DBClasses

    Public MustInherit Class DBC_WorkRecommendedStart
        Inherits IQStaticItem

#Region " Members "

        ''' <summary>
        ''' The text fields begin empty rather than Nothing, so GetAPIModel on a new item sends
        ''' empty strings.
        ''' </summary>
        Private _WorkRecommendedStartShortName As String = ""
        Private _WorkRecommendedStartDescription As String = ""
        Private _WorkRecommendedStartKey As String = ""
        Private _IsDefault As Boolean
        Private _IsDeleted As Boolean
        Private _TS As Byte()
        ''' <summary>
        ''' Created and modified dates take Now() per instance, and both user IDs default to 1.
        ''' These values last only until they are set directly or by SetAPIModel.
        ''' </summary>
        Private _CreatedDate As DateTime = Now()
        Private _CreatedByUserID As Int32 = 1
        Private _ModifiedDate As DateTime = Now()
        Private _ModifiedByUserID As Int32 = 1

#End Region

#Region " Properties "

        Public Property WorkRecommendedStartShortName() As String
            Get
                Return _WorkRecommendedStartShortName
            End Get
            Set(ByVal value As String)
                ' Unchanged text returns here, before validation and before any notification.
                If _WorkRecommendedStartShortName = value Then Return
                ' The short name and key use an upper bound of 50 and the description 100. The
                ' field is written only after ValidateText returns normally.
                Validation.ValidateText(value, "Work Recommended Start Short Name", 0, 50)
                _WorkRecommendedStartShortName = value
                OnPropertyChanged("WorkRecommendedStartShortName")
            End Set
        End Property

        Public Property WorkRecommendedStartDescription() As String
            Get
                Return _WorkRecommendedStartDescription
            End Get
            Set(ByVal value As String)
                If _WorkRecommendedStartDescription = value Then Return
                Validation.ValidateText(value, "Work Recommended Start Description", 0, 100)
                _WorkRecommendedStartDescription = value
                OnPropertyChanged("WorkRecommendedStartDescription")
            End Set
        End Property

        Public Property WorkRecommendedStartKey() As String
            Get
                Return _WorkRecommendedStartKey
            End Get
            Set(ByVal value As String)
                If _WorkRecommendedStartKey = value Then Return
                Validation.ValidateText(value, "Work Recommended Start Key", 0, 50)
                _WorkRecommendedStartKey = value
                OnPropertyChanged("WorkRecommendedStartKey")
            End Set
        End Property

        ''' <summary>
        ''' Overrides the base, so callers using the base type see this flag; no validation applies
        ''' to Boolean values.
        ''' </summary>
        Public Overrides Property IsDefault() As Boolean
            Get
                Return _IsDefault
            End Get
            Set(ByVal value As Boolean)
                If _IsDefault = value Then Return
                _IsDefault = value
                OnPropertyChanged("IsDefault")
            End Set
        End Property

        Public Overrides Property IsDeleted() As Boolean
            Get
                Return _IsDeleted
            End Get
            Set(ByVal value As Boolean)
                If _IsDeleted = value Then Return
                _IsDeleted = value
                OnPropertyChanged("IsDeleted")
            End Set
        End Property

        Public Property TS() As Byte()
            Get
                Return _TS
            End Get
            Set(ByVal value As Byte())
                ' Any CompareByteArray result other than 0 replaces TS and raises a notification
                ' for it.
                If Validation.CompareByteArray(_TS, value) = 0 Then Return
                _TS = value
                OnPropertyChanged("TS")
            End Set
        End Property

        Public Property CreatedDate() As DateTime
            Get
                Return _CreatedDate
            End Get
            Set(ByVal value As DateTime)
                ' Date equality compares ticks, so assigning the same instant again raises
                ' nothing.
                If _CreatedDate = value Then Return
                _CreatedDate = value
                OnPropertyChanged("CreatedDate")
            End Set
        End Property

        Public Property CreatedByUserID() As Int32
            Get
                Return _CreatedByUserID
            End Get
            Set(ByVal value As Int32)
                If _CreatedByUserID = value Then Return
                _CreatedByUserID = value
                OnPropertyChanged("CreatedByUserID")
            End Set
        End Property

        Public Property ModifiedDate() As DateTime
            Get
                Return _ModifiedDate
            End Get
            Set(ByVal value As DateTime)
                If _ModifiedDate = value Then Return
                _ModifiedDate = value
                OnPropertyChanged("ModifiedDate")
            End Set
        End Property

        Public Property ModifiedByUserID() As Int32
            Get
                Return _ModifiedByUserID
            End Get
            Set(ByVal value As Int32)
                If _ModifiedByUserID = value Then Return
                _ModifiedByUserID = value
                OnPropertyChanged("ModifiedByUserID")
            End Set
        End Property



#End Region

#Region " API Methods "
        ''' <summary>
        ''' Copies every member, including TS and the audit stamps, into a newly created API object,
        ''' reading each through its property.
        ''' </summary>
        Function GetAPIModel() As webApi.WorkRecommendedStart
            Dim p As New webApi.WorkRecommendedStart

            p.id = Me.ID
            p.workRecommendedStartShortName = Me.WorkRecommendedStartShortName
            p.workRecommendedStartDescription = Me.WorkRecommendedStartDescription
            p.workRecommendedStartKey = Me.WorkRecommendedStartKey
            p.isDefault = Me.IsDefault
            p.isDeleted = Me.IsDeleted
            p.tS = Me.TS
            p.createdDate = Me.CreatedDate
            p.createdByUserID = Me.CreatedByUserID
            p.modifiedDate = Me.ModifiedDate
            p.modifiedByUserID = Me.ModifiedByUserID

            Return p
        End Function

        Shared Function SetAPIModel(ByVal api As webApi.WorkRecommendedStart) As WorkRecommendedStart
            ' Fills a brand-new WorkRecommendedStart via the overload below.
            Return DBC_WorkRecommendedStart.SetAPIModel(api, New WorkRecommendedStart)
        End Function

        ''' <summary>
        ''' Works on the caller's instance and returns it. The ID is set first, then each property
        ''' through its setter, so unchanged values raise no notification and a rejected string
        ''' stops the copy partway.
        ''' </summary>
        Shared Function SetAPIModel(ByVal api As webApi.WorkRecommendedStart, itm As WorkRecommendedStart) As WorkRecommendedStart
            Dim p As WorkRecommendedStart = itm

            p.ID = api.id
            p.WorkRecommendedStartShortName = api.workRecommendedStartShortName
            p.WorkRecommendedStartDescription = api.workRecommendedStartDescription
            p.WorkRecommendedStartKey = api.workRecommendedStartKey
            p.IsDefault = api.isDefault
            p.IsDeleted = api.isDeleted
            p.TS = api.tS
            p.CreatedDate = api.createdDate
            p.CreatedByUserID = api.createdByUserID
            p.ModifiedDate = api.modifiedDate
            p.ModifiedByUserID = api.modifiedByUserID

            Return p
        End Function
#End Region


#Region " Collection "
        ''' <summary>
        ''' MustInherit and a protected constructor restrict this WorkRecommendedStart collection to
        ''' subclasses.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits IQStaticItem.Collection(Of WorkRecommendedStart)

            Protected Sub New()

            End Sub

        End Class
#End Region

    End Class

End Namespace
