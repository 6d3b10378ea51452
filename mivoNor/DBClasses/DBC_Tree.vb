Imports Telerik.Windows.Controls

Namespace DBClasses
''' <summary>
''' Base for a tree record. It derives from BaseItem directly, not from a survey item, and its
''' collection is an IQItem collection.
''' </summary>
Public MustInherit Class DBC_Tree
	Inherits BaseItem

	Private _TreeGUID As Guid
	''' <summary>
	''' Every setter below follows one pattern: it returns early when the new value equals the
	''' stored one, otherwise it stores the value and raises OnPropertyChanged with a name string.
	''' That string must match the property name exactly, because a renamed property does not update
	''' it. A new record holds Guid.Empty here until a value is assigned.
	''' </summary>
	Public Property TreeGUID() As Guid
		Get
			Return Me._TreeGUID
		End Get
		Set(ByVal value As Guid)
			If Me._TreeGUID = value Then Return
			Me._TreeGUID = value
			OnPropertyChanged("TreeGUID")
		End Set
	End Property

	''' <summary>
	''' The stored Double keeps whatever precision is assigned. Equality is exact, so 1.0 and
	''' 1.0000001 count as a change.
	''' </summary>
	Private _TreeNo As Double
	Public Property TreeNo() As Double
		Get
			Return Me._TreeNo
		End Get
		Set(ByVal value As Double)
			' Plain Double equality is used here. NaN never equals itself, so assigning NaN raises
			' a change every time.
			If Me._TreeNo = value Then Return
			Me._TreeNo = value
			OnPropertyChanged("TreeNo")
		End Set
	End Property

	Private _TreeNo2 As Double
	Public Property TreeNo2() As Double
		Get
			Return Me._TreeNo2
		End Get
		Set(ByVal value As Double)
			If Me._TreeNo2 = value Then Return
			Me._TreeNo2 = value
			OnPropertyChanged("TreeNo2")
		End Set
	End Property

	''' <summary>
	''' Under Equals, two Nothing values are equal, so assigning Nothing over Nothing raises no
	''' change. Nothing compared with a Guid, or with Guid.Empty, is unequal, so the change is
	''' raised.
	''' </summary>
	Private _GroupGUID As Guid?
    Public Property GroupGUID() As Guid?
		Get
			Return Me._GroupGUID
		End Get
		Set(ByVal value As Guid?)
			' Equals is used rather than =, because = with an empty Guid? yields Nothing and would
			' never detect that the value is unchanged.
			If Me._GroupGUID.Equals(value) Then Return
			Me._GroupGUID = value
			OnPropertyChanged("GroupGUID")
		End Set
	End Property

	''' <summary>
	''' TreeTypeID is a plain Integer and reads 0 until set. TreeSubTypeID is nullable, so it can be
	''' left unset.
	''' </summary>
	Private _TreeTypeID As Integer
	Public Property TreeTypeID() As Integer
		Get
			Return Me._TreeTypeID
		End Get
		Set(ByVal value As Integer)
			If Me._TreeTypeID = value Then Return
			Me._TreeTypeID = value
			OnPropertyChanged("TreeTypeID")
		End Set
	End Property

	Private _TreeSubTypeID As Integer?
    Public Property TreeSubTypeID() As Integer?
		Get
			Return Me._TreeSubTypeID
		End Get
		Set(ByVal value As Integer?)
			If Me._TreeSubTypeID.Equals(value) Then Return
			Me._TreeSubTypeID = value
			OnPropertyChanged("TreeSubTypeID")
		End Set
	End Property

	''' <summary>
	''' VB string equality treats Nothing and "" as equal. If the property holds "" and Nothing is
	''' assigned, the setter returns early and the field stays "".
	''' </summary>
	Private _TPO As String = ""
    Public Property TPO() As String
		Get
			Return Me._TPO
		End Get
		Set(ByVal value As String)
			' Validation runs after the equality check, so an unchanged value is never re-checked.
			' It runs before the assignment, so if ValidateText throws, the stored value and
			' listeners are left as they were.
			If Me._TPO = value Then Return
			' Validated only when changed and before storing, with a limit of 0 to 100 characters.
			Validation.ValidateText(value, "T P O", 0, 100)
			Me._TPO = value
			OnPropertyChanged("TPO")
		End Set
	End Property

	''' <summary>
	''' Nullable Date Equals compares ticks only. Two dates with the same ticks but a different Kind
	''' count as unchanged and raise nothing.
	''' </summary>
	Private _TPODate As Date? = Nothing
    Public Property TPODate() As Date?
		Get
			Return Me._TPODate
		End Get
		Set(ByVal value As Date?)
			If Me._TPODate.Equals(value) Then Return
			Me._TPODate = value
			OnPropertyChanged("TPODate")
		End Set
	End Property

	Private _TagNo As String = ""
    Public Property TagNo() As String
		Get
			Return Me._TagNo
		End Get
		Set(ByVal value As String)
			If Me._TagNo = value Then Return
			Validation.ValidateText(value, "Tag No", 0, 100)
			Me._TagNo = value
			OnPropertyChanged("TagNo")
		End Set
	End Property

	Private _Location As String = ""
    ''' <summary>
    ''' Location, Target and TreeData take any length. Only TPO, TagNo and TreeReference are
    ''' length-checked.
    ''' </summary>
    Public Property Location() As String
		Get
			Return Me._Location
		End Get
		Set(ByVal value As String)
			If Me._Location = value Then Return
			Me._Location = value
			OnPropertyChanged("Location")
		End Set
	End Property

	Private _TreeReference As String = ""
    Public Property TreeReference() As String
		Get
			Return Me._TreeReference
		End Get
		Set(ByVal value As String)
			If Me._TreeReference = value Then Return
			Validation.ValidateText(value, "Tree Reference", 0, 100)
			Me._TreeReference = value
			OnPropertyChanged("TreeReference")
		End Set
	End Property

	''' <summary>
	''' SiteID and AreaID are non-nullable and read 0 until they are assigned.
	''' </summary>
	Private _SiteID As Integer
	Public Property SiteID() As Integer
		Get
			Return Me._SiteID
		End Get
		Set(ByVal value As Integer)
			If Me._SiteID = value Then Return
			Me._SiteID = value
			OnPropertyChanged("SiteID")
		End Set
	End Property

	Private _AreaID As Integer
	Public Property AreaID() As Integer
		Get
			Return Me._AreaID
		End Get
		Set(ByVal value As Integer)
			If Me._AreaID = value Then Return
			Me._AreaID = value
			OnPropertyChanged("AreaID")
		End Set
	End Property

	''' <summary>
	''' The nullable Boolean has three states: Nothing, True and False. Moving between any two of
	''' them raises a change.
	''' </summary>
	Private _IsConservationArea As Boolean? = Nothing
    Public Property IsConservationArea() As Boolean?
		Get
			Return Me._IsConservationArea
		End Get
		Set(ByVal value As Boolean?)
			If Me._IsConservationArea.Equals(value) Then Return
			Me._IsConservationArea = value
			OnPropertyChanged("IsConservationArea")
		End Set
	End Property

	Private _RiskRatingID As Integer?
    Public Property RiskRatingID() As Integer?
		Get
			Return Me._RiskRatingID
		End Get
		Set(ByVal value As Integer?)
			If Me._RiskRatingID.Equals(value) Then Return
			Me._RiskRatingID = value
			OnPropertyChanged("RiskRatingID")
		End Set
	End Property

	''' <summary>
	''' A new tree starts with status ID 1 rather than 0.
	''' </summary>
	Private _TreeStatusID As Integer = 1
    Public Property TreeStatusID() As Integer
		Get
			Return Me._TreeStatusID
		End Get
		Set(ByVal value As Integer)
			If Me._TreeStatusID = value Then Return
			Me._TreeStatusID = value
			OnPropertyChanged("TreeStatusID")
		End Set
	End Property

	Private _Target As String = ""
    Public Property Target() As String
		Get
			Return Me._Target
		End Get
		Set(ByVal value As String)
			If Me._Target = value Then Return
			Me._Target = value
			OnPropertyChanged("Target")
		End Set
	End Property

	Private _TreeRiskZoneID As Integer?
    Public Property TreeRiskZoneID() As Integer?
		Get
			Return Me._TreeRiskZoneID
		End Get
		Set(ByVal value As Integer?)
			If Me._TreeRiskZoneID.Equals(value) Then Return
			Me._TreeRiskZoneID = value
			OnPropertyChanged("TreeRiskZoneID")
		End Set
	End Property

	''' <summary>
	''' Unlike TreeNo, this setter goes through Nullable Equals, which uses Double.Equals.
	''' Double.Equals treats NaN as equal to NaN, so assigning NaN over NaN raises no change here.
	''' </summary>
	Private _GroupRPADistance As Double?
    Public Property GroupRPADistance() As Double?
		Get
			Return Me._GroupRPADistance
		End Get
		Set(ByVal value As Double?)
			If Me._GroupRPADistance.Equals(value) Then Return
			Me._GroupRPADistance = value
			OnPropertyChanged("GroupRPADistance")
		End Set
	End Property

	Private _TreeData As String = ""
    Public Property TreeData() As String
		Get
			Return Me._TreeData
		End Get
		Set(ByVal value As String)
			If Me._TreeData = value Then Return
			Me._TreeData = value
			OnPropertyChanged("TreeData")
		End Set
	End Property

	Private _TreePlantedDate As Date? = Nothing
    Public Property TreePlantedDate() As Date?
		Get
			Return Me._TreePlantedDate
		End Get
		Set(ByVal value As Date?)
			If Me._TreePlantedDate.Equals(value) Then Return
			Me._TreePlantedDate = value
			OnPropertyChanged("TreePlantedDate")
		End Set
	End Property

	Private _TreeRemovedDate As Date? = Nothing
    Public Property TreeRemovedDate() As Date?
		Get
			Return Me._TreeRemovedDate
		End Get
		Set(ByVal value As Date?)
			If Me._TreeRemovedDate.Equals(value) Then Return
			Me._TreeRemovedDate = value
			OnPropertyChanged("TreeRemovedDate")
		End Set
	End Property

	Private _IsDeleted As Boolean
	Public Property IsDeleted() As Boolean
		Get
			Return Me._IsDeleted
		End Get
		Set(ByVal value As Boolean)
			If Me._IsDeleted = value Then Return
			Me._IsDeleted = value
			OnPropertyChanged("IsDeleted")
		End Set
	End Property

	''' <summary>
	''' TS starts as Nothing. The setter keeps the array it is given, not a copy. If the caller
	''' later changes its elements, those changes skip this setter and raise no notification.
	''' </summary>
	Private _TS As Byte()
	Public Property TS() As Byte()
		Get
			Return Me._TS
		End Get
		Set(ByVal value As Byte())
			' Compared by contents through CompareByteArray, where 0 means no change.
			If Validation.CompareByteArray(Me._TS, value) = 0 Then Return
			Me._TS = value
			OnPropertyChanged("TS")
		End Set
	End Property

	''' <summary>
	''' The created and modified dates here are non-nullable, unlike on pest and disease findings.
	''' Both start at construction time.
	''' </summary>
	Private _CreatedDate As Date = Now
	Public Property CreatedDate() As Date
		Get
			Return Me._CreatedDate
		End Get
		Set(ByVal value As Date)
			If Me._CreatedDate = value Then Return
			Me._CreatedDate = value
			OnPropertyChanged("CreatedDate")
		End Set
	End Property

	Private _CreatedByUserID As Integer
	Public Property CreatedByUserID() As Integer
		Get
			Return Me._CreatedByUserID
		End Get
		Set(ByVal value As Integer)
			If Me._CreatedByUserID = value Then Return
			Me._CreatedByUserID = value
			OnPropertyChanged("CreatedByUserID")
		End Set
	End Property

	''' <summary>
	''' ModifiedDate is not touched by any setter above. It changes only when it is assigned
	''' directly.
	''' </summary>
	Private _ModifiedDate As Date = Now
	Public Property ModifiedDate() As Date
		Get
			Return Me._ModifiedDate
		End Get
		Set(ByVal value As Date)
			If Me._ModifiedDate = value Then Return
			Me._ModifiedDate = value
			OnPropertyChanged("ModifiedDate")
		End Set
	End Property

	Private _ModifiedByUserID As Integer
	Public Property ModifiedByUserID() As Integer
		Get
			Return Me._ModifiedByUserID
		End Get
		Set(ByVal value As Integer)
			If Me._ModifiedByUserID = value Then Return
			Me._ModifiedByUserID = value
			OnPropertyChanged("ModifiedByUserID")
		End Set
	End Property

	''' <summary>
	''' One-to-one copy of every field, ID first, with no conversion or checks.
	''' </summary>
	Public Function GetAPIModel() As mivoNor.webApi.Tree
		' Each value is assigned straight across. The TS array is passed by reference, so the API
		' model and this record share the same array.
		Dim apiModel As New mivoNor.webApi.Tree
		apiModel.id = Me.ID
        apiModel.treeGUID = Me.TreeGUID
        apiModel.treeNo = Me.TreeNo
        apiModel.treeNo2 = Me.TreeNo2
        apiModel.groupGUID = Me.GroupGUID
        apiModel.treeTypeID = Me.TreeTypeID
        apiModel.treeSubTypeID = Me.TreeSubTypeID
        apiModel.tPO = Me.TPO
        apiModel.tPODate = Me.TPODate
        apiModel.tagNo = Me.TagNo
        apiModel.location = Me.Location
        apiModel.treeReference = Me.TreeReference
        apiModel.siteID = Me.SiteID
        apiModel.areaID = Me.AreaID
        apiModel.isConservationArea = Me.IsConservationArea
        apiModel.riskRatingID = Me.RiskRatingID
        apiModel.treeStatusID = Me.TreeStatusID
        apiModel.target = Me.Target
        apiModel.treeRiskZoneID = Me.TreeRiskZoneID
        apiModel.groupRPADistance = Me.GroupRPADistance
        apiModel.treeData = Me.TreeData
        apiModel.treePlantedDate = Me.TreePlantedDate
        apiModel.treeRemovedDate = Me.TreeRemovedDate
		apiModel.isDeleted = Me.IsDeleted
		apiModel.tS = Me.TS
		apiModel.createdDate = Me.CreatedDate
		apiModel.createdByUserID = Me.CreatedByUserID
		apiModel.modifiedDate = Me.ModifiedDate
		apiModel.modifiedByUserID = Me.ModifiedByUserID
		Return apiModel
	End Function

	''' <summary>
	''' The new Tree starts with this class's defaults, such as TreeStatusID 1 and both dates set to
	''' Now. The copy then replaces every one of them with the API values.
	''' </summary>
	Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.Tree) As Tree
        ' IsLoading stays True while every setter runs during the copy, and is reset afterwards.
        ' The overload taking an existing item leaves IsLoading as the caller set it.
        Dim itm As New Tree() With {.IsLoading = True}
        ' The IsLoading flag is set before this call and cleared only after it returns normally.
        ' If a setter throws during the copy, the exception leaves this method, IsLoading is never
        ' cleared and no item is returned.
        SetAPIModel(api, itm)
        itm.IsLoading = False
        Return itm
	End Function

	''' <summary>
	''' Assignments run through the setters, so TPO, TagNo and TreeReference are length-checked and
	''' changes are announced as they are copied.
	''' </summary>
	Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.Tree, ByVal itm As Tree) As Tree
		' Fields are copied in this order, so change notifications fire in this order too. Because
		' the setters skip equal values, reusing an item raises notifications only for the fields
		' that differ. For example, if the item already holds TreeNo 5 and api.treeNo is 5, no
		' TreeNo change is raised.
		itm.ID = api.id
        itm.TreeGUID = api.treeGUID
        itm.TreeNo = api.treeNo
        itm.TreeNo2 = api.treeNo2
        itm.GroupGUID = api.groupGUID
        itm.TreeTypeID = api.treeTypeID
        itm.TreeSubTypeID = api.treeSubTypeID
        ' If api.tPO fails its length check, the exception comes here. By then ID through
        ' TreeSubTypeID are already copied, so the passed item is left partly updated.
        itm.TPO = api.tPO
        itm.TPODate = api.tPODate
        itm.TagNo = api.tagNo
        ' Location, Target and TreeData are copied without checks, so text of any length from the
        ' API is accepted.
        itm.Location = api.location
        itm.TreeReference = api.treeReference
        itm.SiteID = api.siteID
        itm.AreaID = api.areaID
        itm.IsConservationArea = api.isConservationArea
        itm.RiskRatingID = api.riskRatingID
        itm.TreeStatusID = api.treeStatusID
        itm.Target = api.target
        itm.TreeRiskZoneID = api.treeRiskZoneID
        itm.GroupRPADistance = api.groupRPADistance
        itm.TreeData = api.treeData
        itm.TreePlantedDate = api.treePlantedDate
        itm.TreeRemovedDate = api.treeRemovedDate
		itm.IsDeleted = api.isDeleted
		' The incoming array is compared by contents. If the bytes match the stored array, the old
		' array reference is kept and nothing is raised.
		itm.TS = api.tS
		' CreatedDate and ModifiedDate take the API values directly. The construction-time Now set
		' on a new item is overwritten unless the ticks match.
		itm.CreatedDate = api.createdDate
		itm.CreatedByUserID = api.createdByUserID
		itm.ModifiedDate = api.modifiedDate
		itm.ModifiedByUserID = api.modifiedByUserID
		Return itm
	End Function

    ''' <summary>
    ''' The protected constructor means instances come only from a derived collection.
    ''' </summary>
    Public MustInherit Shadows Class Collection
        Inherits IQItem.Collection(Of Tree)

        ''' <summary>
        ''' This collection adds no members. It exists so that a concrete tree collection can derive
        ''' from it and inherit the IQItem.Collection behaviour typed to Tree.
        ''' </summary>
        Protected Sub New()
        End Sub

    End Class

End Class
End Namespace
