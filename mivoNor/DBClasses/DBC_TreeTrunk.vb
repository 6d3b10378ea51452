' Holds the fields of one trunk measurement within a tree survey and converts them to and from the
' webApi.TreeTrunk transfer object. Each property setter returns early when the new value equals
' the stored one; otherwise it stores the value and calls OnPropertyChanged with the property
' name, so copying an unchanged record raises no notifications from these setters. GetAPIModel
' reads the properties out into a fresh transfer object. SetAPIModel writes the transfer object's
' fields back through those same setters, either into a new item built for a given survey or into
' an existing one.
Namespace DBClasses
Public MustInherit Class DBC_TreeTrunk
Inherits TreeSurveyNumberValueItem

#Region " Property Declarations "

    Private _TreeSurveyID As Integer
    Private _Diameter As Integer
    Private _IsOverIvy As Boolean
    Private _IsEstimated As Boolean
    ''' <summary>
    ''' Defaults to 1 rather than 0, so a trunk created without a stem count reads as a single stem
    ''' until SetAPIModel or a caller overwrites it.
    ''' </summary>
    Private _NoOfStems As Integer = 1
    Private _DbHHeightID As System.Nullable(Of Integer)
    Private _CompassID As System.Nullable(Of Integer)
    Private _TreeTrunkGUID As System.Nullable(Of System.Guid)

#End Region

#Region " Properties "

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
    Public Property Diameter() As Integer
        Get
            Return _Diameter
        End Get
        Set(ByVal value As Integer)
            If _Diameter = value Then Exit Property
            _Diameter = value
            OnPropertyChanged("Diameter")
        End Set
    End Property
    Public Property IsOverIvy() As Boolean
        Get
            Return _IsOverIvy
        End Get
        Set(ByVal value As Boolean)
            If _IsOverIvy = value Then Exit Property
            _IsOverIvy = value
            OnPropertyChanged("IsOverIvy")
        End Set
    End Property
    Public Property IsEstimated() As Boolean
        Get
            Return _IsEstimated
        End Get
        Set(ByVal value As Boolean)
            If _IsEstimated = value Then Exit Property
            _IsEstimated = value
            OnPropertyChanged("IsEstimated")
        End Set
    End Property
    Public Property NoOfStems() As Integer
        Get
            Return _NoOfStems
        End Get
        Set(ByVal value As Integer)
            If _NoOfStems = value Then Exit Property
            _NoOfStems = value
            OnPropertyChanged("NoOfStems")
        End Set
    End Property
    Public Property DbHHeightID() As System.Nullable(Of Integer)
        Get
            Return _DbHHeightID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            ' Equals is used instead of = because VB's = on two nullables yields Nothing when
            ' either side is empty, which would fail the test and re-notify when setting empty
            ' over empty. With Equals, empty versus empty counts as equal and empty versus 5 does
            ' not.
            If _DbHHeightID.Equals(value) Then Exit Property
            _DbHHeightID = value
            OnPropertyChanged("DbHHeightID")
        End Set
    End Property
    Public Property CompassID() As System.Nullable(Of Integer)
        Get
            Return _CompassID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If _CompassID.Equals(value) Then Exit Property
            _CompassID = value
            OnPropertyChanged("CompassID")
        End Set
    End Property
    Public Property TreeTrunkGUID() As System.Nullable(Of System.Guid)
        Get
            Return _TreeTrunkGUID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
            If _TreeTrunkGUID.Equals(value) Then Exit Property
            _TreeTrunkGUID = value
            OnPropertyChanged("TreeTrunkGUID")
        End Set
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' The survey is only passed on to the base class; none of the fields declared here are filled
    ''' from it.
    ''' </summary>
    Public Sub New(ByVal treeSurvey As TreeSurvey)
        MyBase.New(treeSurvey)
    End Sub

#End Region

#Region " Conversion Methods "

    Public Function GetAPIModel() As webApi.TreeTrunk
        Dim _api As New webApi.TreeTrunk
        _api.id = Me.ID
        _api.treeSurveyID = Me.TreeSurveyID
        _api.treeNo = Me.TreeNo
        _api.diameter = Me.Diameter
        _api.isOverIvy = Me.IsOverIvy
        _api.isEstimated = Me.IsEstimated
        _api.noOfStems = Me.NoOfStems
        _api.dbHHeightID = Me.DbHHeightID
        _api.compassID = Me.CompassID
        _api.treeTrunkGUID = Me.TreeTrunkGUID

        Return _api
    End Function
    Public Shared Function SetAPIModel(ByVal api As webApi.TreeTrunk,
                         ByVal treeSurvey As TreeSurvey) As TreeTrunk

        Dim _itm As New TreeTrunk(treeSurvey)
        ' Delegates to the overload below so the field mapping lives in one place.
        Return SetAPIModel(api, _itm)

    End Function
    Public Shared Function SetAPIModel(ByVal api As webApi.TreeTrunk,
                         ByVal itm As TreeTrunk) As TreeTrunk

        ' Every field, ID and TreeNo included, is set through its property, so any value that
        ' differs from the item's current one raises a change notification, while values that
        ' already match stay silent.
        itm.ID = api.id
        itm.TreeSurveyID = api.treeSurveyID
        itm.TreeNo = api.treeNo
        itm.Diameter = api.diameter
        itm.IsOverIvy = api.isOverIvy
        itm.IsEstimated = api.isEstimated
        itm.NoOfStems = api.noOfStems
        itm.DbHHeightID = api.dbHHeightID
        itm.CompassID = api.compassID
        itm.TreeTrunkGUID = api.treeTrunkGUID

        Return itm

    End Function

#End Region

    Public MustInherit Class Collection
        Inherits TreeNumberItemCollection(Of TreeTrunk)

        Public Sub New(ByVal treeSurvey As TreeSurvey)
            MyBase.New(treeSurvey)
        End Sub

    End Class

End Class
End Namespace
