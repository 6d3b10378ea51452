' Holds one soil-type lookup entry, with the same layout and flow as the soil-condition entry:
' short name, description, key, default and deleted flags, a TS byte array and audit values.
' Setters skip unchanged values, run Validation.ValidateText on the text fields and then raise
' OnPropertyChanged. GetAPIModel copies all eleven values out to a new webApi.SoilType.
' SetAPIModel copies them back through the setters, either into a new SoilType or into one passed
' in. The nested Collection gives a collection typed to SoilType.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports arbUpdateModelClasses
Imports arbUpdateModelClasses.DBClasses

Namespace DBClasses

    Public MustInherit Class DBC_SoilType
        Inherits IQStaticItem

        ' member variables
        Private _SoilTypeShortName As String = ""
        Private _SoilTypeDescription As String = ""
        Private _SoilTypeKey As String = ""
        Private _IsDefault As Boolean
        Private _IsDeleted As Boolean
        Private _TS() As Byte
        ''' <summary>
        ''' A new instance gets the clock time for both dates and user 1 for both user IDs, until
        ''' SetAPIModel or a setter replaces them.
        ''' </summary>
        Private _CreatedDate As DateTime = Now
        Private _CreatedByUserID As Integer = 1
        Private _ModifiedDate As DateTime = Now
        Private _ModifiedByUserID As Integer = 1

        ' properties
        Public Property SoilTypeShortName() As String
            Get
                Return _SoilTypeShortName
            End Get
            Set(ByVal value As String)
                If _SoilTypeShortName = value Then Exit Property
                ' The short name and the key are passed the bound 50 and the description 100. A
                ' check that throws leaves the previous value and raises no notification.
                Validation.ValidateText(value, "Soil Type Short Name", 0, 50)
                _SoilTypeShortName = value
                OnPropertyChanged("SoilTypeShortName")
            End Set
        End Property

        Public Property SoilTypeDescription() As String
            Get
                Return _SoilTypeDescription
            End Get
            Set(ByVal value As String)
                If _SoilTypeDescription = value Then Exit Property
                Validation.ValidateText(value, "Soil Type Description", 0, 100)
                _SoilTypeDescription = value
                OnPropertyChanged("SoilTypeDescription")
            End Set
        End Property

        Public Property SoilTypeKey() As String
            Get
                Return _SoilTypeKey
            End Get
            Set(ByVal value As String)
                If _SoilTypeKey = value Then Exit Property
                Validation.ValidateText(value, "Soil Type Key", 0, 50)
                _SoilTypeKey = value
                OnPropertyChanged("SoilTypeKey")
            End Set
        End Property

        ''' <summary>
        ''' This overrides the base member so that IQStaticItem code reads this flag. Setting it
        ''' affects this entry alone.
        ''' </summary>
        Public Overrides Property IsDefault() As Boolean
            Get
                Return _IsDefault
            End Get
            Set(ByVal value As Boolean)
                If _IsDefault = value Then Exit Property
                _IsDefault = value
                OnPropertyChanged("IsDefault")
            End Set
        End Property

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
            Set(ByVal value() As Byte)
                ' Equal bytes, judged by a 0 result from CompareByteArray, mean no store and no
                ' notification. Otherwise the caller's array is kept by reference, not copied.
                If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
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
        ''' Each call creates a new model. The strings and the TS array go across as references, and
        ''' the nullable-free values are copied.
        ''' </summary>
        Public Function GetAPIModel() As webApi.SoilType
            Dim apiM As New webApi.SoilType
            With apiM
                .id = Me.ID
                .soilTypeShortName = Me.SoilTypeShortName
                .soilTypeDescription = Me.SoilTypeDescription
                .soilTypeKey = Me.SoilTypeKey
                .isDefault = Me.IsDefault
                .isDeleted = Me.IsDeleted
                .tS = Me.TS
                .createdDate = Me.CreatedDate
                .createdByUserID = Me.CreatedByUserID
                .modifiedDate = Me.ModifiedDate
                .modifiedByUserID = Me.ModifiedByUserID
            End With
            Return apiM
        End Function

        ''' <summary>
        ''' Starts from a new SoilType whose construction defaults are then overwritten field by
        ''' field.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As webApi.SoilType) As SoilType
            Dim itm As New SoilType
            Return SetAPIModel(api, itm)
        End Function

        ''' <summary>
        ''' Assigns through the setters in the order shown and returns itm. If the SoilTypeShortName
        ''' check throws, only ID has changed so far; the later fields keep their previous values.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As webApi.SoilType, ByVal itm As SoilType) As SoilType
            With itm
                .ID = api.id
                .SoilTypeShortName = api.soilTypeShortName
                .SoilTypeDescription = api.soilTypeDescription
                .SoilTypeKey = api.soilTypeKey
                .IsDefault = api.isDefault
                .IsDeleted = api.isDeleted
                .TS = api.tS
                .CreatedDate = api.createdDate
                .CreatedByUserID = api.createdByUserID
                .ModifiedDate = api.modifiedDate
                .ModifiedByUserID = api.modifiedByUserID
            End With
            Return itm
        End Function

        ''' <summary>
        ''' Shadows the base nested Collection so that the name resolves to a collection of
        ''' SoilType. Only a derived class of it can be created.
        ''' </summary>
        Public MustInherit Shadows Class Collection
            Inherits IQStaticItem.Collection(Of SoilType)
        End Class

    End Class

End Namespace
