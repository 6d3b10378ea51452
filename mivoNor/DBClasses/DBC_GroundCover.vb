' Holds one ground-cover lookup row and converts it to and from webApi.GroundCover. Every setter
' compares the incoming value with the stored one and leaves early on a match, so
' OnPropertyChanged is raised only when the value changes. The short name, description and key are
' validated before being stored. GetAPIModel copies each property out, and SetAPIModel copies each
' transfer field back in through the same setters. Both directions therefore see identical rules.
Imports System.ComponentModel

Namespace DBClasses
Public MustInherit Class DBC_GroundCover
    Inherits IQStaticItem

    Private _GroundCoverShortName As String = ""
    Private _GroundCoverDescription As String = ""
    Private _GroundCoverKey As String = ""
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    ''' <summary>
    ''' Nothing until first assigned.
    ''' </summary>
    Private _TS() As Byte
    ''' <summary>
    ''' Now is captured at construction, so an unsaved item shows its construction time.
    ''' _ModifiedDate starts the same way.
    ''' </summary>
    Private _CreatedDate As Date = Now
    ''' <summary>
    ''' The creator and modifier IDs both start at 1 until assigned.
    ''' </summary>
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As Date = Now
    Private _ModifiedByUserID As Integer = 1

    Property GroundCoverShortName As String
        Get
            Return _GroundCoverShortName
        End Get
        Set(value As String)
            ' VB treats Nothing and "" as equal strings here, so clearing an already empty value
            ' to Nothing does nothing and notifies nobody.
            If _GroundCoverShortName = value Then Exit Property
            ' Runs before the field changes, so if it throws, the previous value survives. The
            ' bounds are 0 and 50 for the short name and key, and 0 and 100 for the description.
            Validation.ValidateText(value, "Ground Cover Short Name", 0, 50)
            _GroundCoverShortName = value
            OnPropertyChanged("GroundCoverShortName")
        End Set
    End Property

    Property GroundCoverDescription As String
        Get
            Return _GroundCoverDescription
        End Get
        Set(value As String)
            If _GroundCoverDescription = value Then Exit Property
            Validation.ValidateText(value, "Ground Cover Description", 0, 100)
            _GroundCoverDescription = value
            OnPropertyChanged("GroundCoverDescription")
        End Set
    End Property

    Property GroundCoverKey As String
        Get
            Return _GroundCoverKey
        End Get
        Set(value As String)
            If _GroundCoverKey = value Then Exit Property
            Validation.ValidateText(value, "Ground Cover Key", 0, 50)
            _GroundCoverKey = value
            OnPropertyChanged("GroundCoverKey")
        End Set
    End Property

    Overrides Property IsDefault As Boolean
        Get
            Return _IsDefault
        End Get
        Set(value As Boolean)
            If _IsDefault = value Then Exit Property
            _IsDefault = value
            OnPropertyChanged("IsDefault")
        End Set
    End Property

    Overrides Property IsDeleted As Boolean
        Get
            Return _IsDeleted
        End Get
        Set(value As Boolean)
            If _IsDeleted = value Then Exit Property
            _IsDeleted = value
            OnPropertyChanged("IsDeleted")
        End Set
    End Property

    Property TS() As Byte()
        Get
            Return _TS
        End Get
        Set(value() As Byte)
            ' Compares contents, not references, with 0 meaning the arrays match. A changed array
            ' is kept by reference, so later changes the caller makes to it are seen through TS.
            If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
            _TS = value
            OnPropertyChanged("TS")
        End Set
    End Property

    Property CreatedDate As Date
        Get
            Return _CreatedDate
        End Get
        Set(value As Date)
            If _CreatedDate = value Then Exit Property
            _CreatedDate = value
            OnPropertyChanged("CreatedDate")
        End Set
    End Property

    Property CreatedByUserID As Integer
        Get
            Return _CreatedByUserID
        End Get
        Set(value As Integer)
            If _CreatedByUserID = value Then Exit Property
            _CreatedByUserID = value
            OnPropertyChanged("CreatedByUserID")
        End Set
    End Property

    Property ModifiedDate As Date
        Get
            Return _ModifiedDate
        End Get
        Set(value As Date)
            If _ModifiedDate = value Then Exit Property
            _ModifiedDate = value
            OnPropertyChanged("ModifiedDate")
        End Set
    End Property

    Property ModifiedByUserID As Integer
        Get
            Return _ModifiedByUserID
        End Get
        Set(value As Integer)
            If _ModifiedByUserID = value Then Exit Property
            _ModifiedByUserID = value
            OnPropertyChanged("ModifiedByUserID")
        End Set
    End Property

    ''' <summary>
    ''' Builds a new transfer object from the current values. TS is passed by reference, so both
    ''' objects point at the same bytes.
    ''' </summary>
    Public Function GetAPIModel() As webApi.GroundCover
        Dim api As New webApi.GroundCover
        api.id = ID
        api.groundCoverShortName = GroundCoverShortName
        api.groundCoverDescription = GroundCoverDescription
        api.groundCoverKey = GroundCoverKey
        api.isDefault = IsDefault
        api.isDeleted = IsDeleted
        api.tS = TS
        api.createdDate = CreatedDate
        api.createdByUserID = CreatedByUserID
        api.modifiedDate = ModifiedDate
        api.modifiedByUserID = ModifiedByUserID
        Return api
    End Function

    ''' <summary>
    ''' Creates a new GroundCover and fills it through the overload that takes a target.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.GroundCover) As GroundCover
        Dim itm As New GroundCover
        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Each assignment goes through a setter, so equal values are skipped and text is validated. A
    ''' throw midway leaves itm with the fields before it already changed. The itm passed in is
    ''' updated in place and returned.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.GroundCover, itm As GroundCover) As GroundCover
        itm.ID = api.id
        itm.GroundCoverShortName = api.groundCoverShortName
        itm.GroundCoverDescription = api.groundCoverDescription
        itm.GroundCoverKey = api.groundCoverKey
        itm.IsDefault = api.isDefault
        itm.IsDeleted = api.isDeleted
        itm.TS = api.tS
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID
        Return itm
    End Function

    ''' <summary>
    ''' MustInherit, so a subclass must exist before a collection of GroundCover items can be
    ''' created.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of GroundCover)
    End Class

End Class
End Namespace
