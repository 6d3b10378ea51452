' Holds quality, landscape value, potential, age and category IDs plus an integer Size for one
' record, and maps them to and from mivoNor.webApi.QVPCheck. Each setter stores a new value and
' raises OnPropertyChanged with the property name, and skips the work when the value is unchanged.
' GetAPIModel copies outward into a new model. SetAPIModel copies inward through those setters,
' and its one-argument form first constructs the mivoNor.QVPCheck it fills.
Namespace DBClasses
''' <summary>
''' Abstract base combining quality, landscape value, size, potential, age and category; the
''' factories return the concrete mivoNor.QVPCheck.
''' </summary>
Public MustInherit Class DBC_QVPCheck
    Inherits mivoNor.IQStaticItem

#Region "Private Variables"
    ''' <summary>
    ''' Every field defaults to 0 and has no range check, so negative values are stored as given.
    ''' </summary>
    Private _QualityID As Integer
    Private _LandscapeValueID As Integer
    Private _Size As Integer
    Private _PotentialID As Integer
    Private _AgeID As Integer
    Private _CategoryID As Integer
#End Region

#Region "Standard Properties"
    Public Property QualityID() As Integer
        Get
            Return _QualityID
        End Get
        Set (ByVal Value As Integer)
            If _QualityID = Value Then
                Exit Property
            End If
            _QualityID = Value
            OnPropertyChanged("QualityID")
        End Set
    End Property

    Public Property LandscapeValueID() As Integer
        Get
            Return _LandscapeValueID
        End Get
        Set (ByVal Value As Integer)
            If _LandscapeValueID = Value Then
                Exit Property
            End If
            _LandscapeValueID = Value
            OnPropertyChanged("LandscapeValueID")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other five members, Size is a plain quantity rather than an ID, but it follows
    ''' the same guard-and-notify pattern and accepts any Integer.
    ''' </summary>
    Public Property Size() As Integer
        Get
            Return _Size
        End Get
        Set (ByVal Value As Integer)
            ' Returning here when the value matches suppresses a redundant notification, for
            ' example when SetAPIModel writes back an unchanged size.
            If _Size = Value Then
                Exit Property
            End If
            _Size = Value
            OnPropertyChanged("Size")
        End Set
    End Property

    Public Property PotentialID() As Integer
        Get
            Return _PotentialID
        End Get
        Set (ByVal Value As Integer)
            If _PotentialID = Value Then
                Exit Property
            End If
            _PotentialID = Value
            OnPropertyChanged("PotentialID")
        End Set
    End Property

    Public Property AgeID() As Integer
        Get
            Return _AgeID
        End Get
        Set (ByVal Value As Integer)
            If _AgeID = Value Then
                Exit Property
            End If
            _AgeID = Value
            OnPropertyChanged("AgeID")
        End Set
    End Property

    Public Property CategoryID() As Integer
        Get
            Return _CategoryID
        End Get
        Set (ByVal Value As Integer)
            If _CategoryID = Value Then
                Exit Property
            End If
            _CategoryID = Value
            OnPropertyChanged("CategoryID")
        End Set
    End Property
#End Region

#Region "Standard Methods"
        ''' <summary>
        ''' The new model receives the inherited ID and all six values, in the same order in which
        ''' SetAPIModel reads them back.
        ''' </summary>
        Public Function GetAPIModel() As mivoNor.webApi.QVPCheck
            Dim m As New mivoNor.webApi.QVPCheck
            With m
                .id = Me.ID
                .qualityID = Me.QualityID
                .landscapeValueID = Me.LandscapeValueID
                .size = Me.Size
                .potentialID = Me.PotentialID
                .ageID = Me.AgeID
                .categoryID = Me.CategoryID
            End With
            Return m
        End Function

        ''' <summary>
        ''' Starts from a newly constructed item, so any field not present in the api object is
        ''' still copied, using whatever value the api holds.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.QVPCheck) As mivoNor.QVPCheck
            Dim d As New mivoNor.QVPCheck
            Return SetAPIModel(api, d)
        End Function

        ''' <summary>
        ''' Writes through the property setters, so listeners on itm see one OnPropertyChanged for
        ''' each field that differs. A Nothing api throws before anything is written.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.QVPCheck, ByVal itm As mivoNor.QVPCheck) As mivoNor.QVPCheck
            With itm
                .ID = api.id
                .QualityID = api.qualityID
                .LandscapeValueID = api.landscapeValueID
                .Size = api.size
                .PotentialID = api.potentialID
                .AgeID = api.ageID
                .CategoryID = api.categoryID
            End With
            Return itm
        End Function
#End Region

#Region "Inherited Collection Class"
    ''' <summary>
    ''' Binds the generic base collection to the concrete mivoNor.QVPCheck type and adds no members.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of mivoNor.QVPCheck)

    End Class
#End Region

End Class
End Namespace
