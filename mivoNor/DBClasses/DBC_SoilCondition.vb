' Holds one soil-condition lookup entry: a short name, description and key, the default and
' deleted flags, a TS byte array, and created and modified audit values. Each setter skips an
' unchanged value, checks the three text fields with Validation.ValidateText, stores the value and
' raises OnPropertyChanged. GetAPIModel copies all eleven values, ID included, into a new
' webApi.SoilCondition. SetAPIModel reads them back through the same setters into a new or a
' supplied SoilCondition. The nested Collection narrows IQStaticItem's collection to
' SoilCondition.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports arbUpdateModelClasses
Imports arbUpdateModelClasses.DBClasses

Namespace DBClasses

    Public MustInherit Class DBC_SoilCondition
        Inherits IQStaticItem

        ' member variables
        Private _SoilConditionShortName As String = ""
        Private _SoilConditionDescription As String = ""
        Private _SoilConditionKey As String = ""
        Private _IsDefault As Boolean
        Private _IsDeleted As Boolean
        Private _TS() As Byte
        ''' <summary>
        ''' Both dates take the clock time at construction, and SetAPIModel later overwrites them
        ''' with the API's values.
        ''' </summary>
        Private _CreatedDate As DateTime = Now
        ''' <summary>
        ''' The user IDs default to 1 rather than 0, so an entry that is never assigned a user still
        ''' reports user 1 through GetAPIModel.
        ''' </summary>
        Private _CreatedByUserID As Integer = 1
        Private _ModifiedDate As DateTime = Now
        Private _ModifiedByUserID As Integer = 1

        ' properties
        Public Property SoilConditionShortName() As String
            Get
                Return _SoilConditionShortName
            End Get
            Set(ByVal value As String)
                If _SoilConditionShortName = value Then Exit Property
                ' The short name and the key are each passed the bound 50, and the description is
                ' passed 100. Each check runs before the store, so an exception leaves the old
                ' text in place.
                Validation.ValidateText(value, "Soil Condition Short Name", 0, 50)
                _SoilConditionShortName = value
                OnPropertyChanged("SoilConditionShortName")
            End Set
        End Property

        Public Property SoilConditionDescription() As String
            Get
                Return _SoilConditionDescription
            End Get
            Set(ByVal value As String)
                If _SoilConditionDescription = value Then Exit Property
                Validation.ValidateText(value, "Soil Condition Description", 0, 100)
                _SoilConditionDescription = value
                OnPropertyChanged("SoilConditionDescription")
            End Set
        End Property

        Public Property SoilConditionKey() As String
            Get
                Return _SoilConditionKey
            End Get
            Set(ByVal value As String)
                If _SoilConditionKey = value Then Exit Property
                Validation.ValidateText(value, "Soil Condition Key", 0, 50)
                _SoilConditionKey = value
                OnPropertyChanged("SoilConditionKey")
            End Set
        End Property

        ''' <summary>
        ''' This overrides the base IsDefault, so code holding an IQStaticItem sees this field. The
        ''' setter changes only this entry's flag; it does not touch any other entry.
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
                ' A 0 result from CompareByteArray counts as equal content and skips the store, so
                ' only an array with different bytes replaces the stored reference.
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
        ''' Each call makes a new webApi.SoilCondition. TS is passed by reference, so both objects
        ''' share one byte array afterwards.
        ''' </summary>
        Public Function GetAPIModel() As webApi.SoilCondition
            Dim apiM As New webApi.SoilCondition
            With apiM
                .id = Me.ID
                .soilConditionShortName = Me.SoilConditionShortName
                .soilConditionDescription = Me.SoilConditionDescription
                .soilConditionKey = Me.SoilConditionKey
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

        Public Shared Function SetAPIModel(ByVal api As webApi.SoilCondition) As SoilCondition
            Dim itm As New SoilCondition
            Return SetAPIModel(api, itm)
        End Function

        ''' <summary>
        ''' Fills itm through its setters in the order listed and returns the same object. If a text
        ''' check throws, the fields above it are already changed. A Nothing key arriving while the
        ''' key holds "" compares equal under VB's string = and leaves "" in place.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As webApi.SoilCondition, ByVal itm As SoilCondition) As SoilCondition
            With itm
                .ID = api.id
                .SoilConditionShortName = api.soilConditionShortName
                .SoilConditionDescription = api.soilConditionDescription
                .SoilConditionKey = api.soilConditionKey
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
        ''' Shadows the base nested Collection so that DBC_SoilCondition.Collection is typed to
        ''' SoilCondition. Being MustInherit, it can only be created through a derived class.
        ''' </summary>
        Public MustInherit Shadows Class Collection
            Inherits IQStaticItem.Collection(Of SoilCondition)
        End Class

    End Class

End Namespace
