' Base class for a site's conservation-area record: an area name, free-text notes, a site ID, a TS
' byte array and audit stamps, with Summary reporting the trimmed area name. Setters store and
' notify only on a real change, and the two text fields are validated first. GetAPIModel and the
' SetAPIModel pair convert to and from webApi.ConservationArea, the latter through the setters.
' The nested Collection gives the tree collection blank items bound to its site and tells it when
' a pending new item has gained text.
Imports System.ComponentModel
Imports mivoNor.webApi

Namespace DBClasses
Public MustInherit Class DBC_ConservationArea
    Inherits SiteItem
    ''' <summary>
    ''' Not set by the constructor, so it is 0 until assigned; it is stored apart from the Site
    ''' object passed to the base constructor.
    ''' </summary>
    Private _SiteID As Integer
    Private _ConservationArea As String
    Private _ConservationNotes As String
    Private _TS As Byte()
    Private _CreatedDate As Date
    Private _CreatedByUserID As Integer
    Private _ModifiedDate As Date
    Private _ModifiedByUserID As Integer

    ''' <summary>
    ''' Notes play no part here, so a record with notes but a blank area name has an empty Summary.
    ''' </summary>
    Public Overrides ReadOnly Property Summary As String
        Get
            Return Me.ConservationArea.Trim
        End Get
    End Property
    ''' <summary>
    ''' Passes the owning site to SiteItem, then sets defaults: empty text, the current local time
    ''' for both stamps and user ID 1.
    ''' </summary>
    Public Sub New(site As Site)

        MyBase.New(site)

        _ConservationArea = ""
        _ConservationNotes = ""



        _CreatedDate = Now()
        _CreatedByUserID = 1
        _ModifiedDate = Now()
        _ModifiedByUserID = 1
    End Sub


    Public Property SiteID() As Integer

        Get

            Return _SiteID
        End Get
        Set(ByVal Value As Integer)


            If _SiteID <> Value Then
                _SiteID = Value
                OnPropertyChanged("SiteID")
            End If
        End Set
    End Property
    Public Property ConservationArea() As String

        Get

            Return _ConservationArea
        End Get
        Set(ByVal Value As String)

            If _ConservationArea <> Value Then
                ' The area name is checked against bounds 0 and 100 before it is stored.
                Validation.ValidateText(Value, "Conservation Area", 0, 100)
                _ConservationArea = Value
                OnPropertyChanged("ConservationArea")
            End If
        End Set
    End Property
    Public Property ConservationNotes() As String

        Get

            Return _ConservationNotes
        End Get
        Set(ByVal Value As String)

            If _ConservationNotes <> Value Then
                ' Notes allow the widest bounds in this class, 0 and 500.
                Validation.ValidateText(Value, "Conservation Notes", 0, 500)
                _ConservationNotes = Value
                OnPropertyChanged("ConservationNotes")
            End If
        End Set
    End Property
    Public Property TS() As Byte()

        Get

            Return _TS
        End Get
        Set(ByVal Value As Byte())


            ' Storing and notifying depend on Validation.CompareByteArray returning True, not on a
            ' plain inequality.
            If Validation.CompareByteArray(_TS, Value) Then
                _TS = Value
                OnPropertyChanged("TS")
            End If
        End Set
    End Property
    Public Property CreatedDate() As Date

        Get
            Return _CreatedDate
        End Get
        Set(ByVal Value As Date)


            If _CreatedDate <> Value Then
                _CreatedDate = Value
                OnPropertyChanged("CreatedDate")
            End If
        End Set
    End Property
    Public Property CreatedByUserID() As Integer

        Get

            Return _CreatedByUserID
        End Get
        Set(ByVal Value As Integer)


            If _CreatedByUserID <> Value Then
                _CreatedByUserID = Value
                OnPropertyChanged("CreatedByUserID")
            End If
        End Set
    End Property
    Public Property ModifiedDate() As Date

        Get
            Return _ModifiedDate
        End Get
        Set(ByVal Value As Date)


            If _ModifiedDate <> Value Then
                _ModifiedDate = Value
                OnPropertyChanged("ModifiedDate")
            End If
        End Set
    End Property
    Public Property ModifiedByUserID() As Integer

        Get

            Return _ModifiedByUserID
        End Get
        Set(ByVal Value As Integer)


            If _ModifiedByUserID <> Value Then
                _ModifiedByUserID = Value
                OnPropertyChanged("ModifiedByUserID")
            End If
        End Set
    End Property


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Public Methods
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Function GetAPIModel() As Global.mivoNor.webApi.ConservationArea
        Dim retModel As New Global.mivoNor.webApi.ConservationArea
        retModel.id = Me.ID
        retModel.siteID = Me.SiteID
        retModel.conservationArea = Me.ConservationArea
        retModel.conservationNotes = Me.ConservationNotes
        retModel.tS = Me.TS
        retModel.createdDate = Me.CreatedDate
        retModel.createdByUserID = Me.CreatedByUserID
        retModel.modifiedDate = Me.ModifiedDate
        retModel.modifiedByUserID = Me.ModifiedByUserID
        Return retModel
    End Function

    ''' <summary>
    ''' Creates a ConservationArea for the given site and fills it from the API model. The SiteID
    ''' property then comes from api.siteID, not from the site argument.
    ''' </summary>
    Public Shared Function SetAPIModel(api As Global.mivoNor.webApi.ConservationArea, site As Site) As Global.mivoNor.ConservationArea
        Dim retItm As New Global.mivoNor.ConservationArea(site)
        Return SetAPIModel(api, retItm)
    End Function

    Public Shared Function SetAPIModel(api As Global.mivoNor.webApi.ConservationArea, itm As Global.mivoNor.ConservationArea) As Global.mivoNor.ConservationArea
        ' Values go through the setters in order, so a validation failure on a text field leaves
        ' the fields before it already updated.
        itm.ID = api.id
        itm.SiteID = api.siteID
        itm.ConservationArea = api.conservationArea
        itm.ConservationNotes = api.conservationNotes
        itm.TS = api.tS
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID
        Return itm
    End Function


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Collection Class
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public MustInherit Class Collection
        Inherits TreeItemCollection(Of Global.mivoNor.ConservationArea)

        '''''''''''''''''''''''''''''''''''''''''''''''''
        Protected Overrides Function NewItemHasData(e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            ' Only changes to the two text properties are checked; any other property name, such
            ' as SiteID or TS, returns False even if text is already present.
            Select Case e.PropertyName
                Case "ConservationArea", "ConservationNotes"

                    ' String > "" is True for any non-empty text and False for "" or Nothing. For
                    ' example, area "" with notes "x" returns True on the next line.
                    If Me.NewItem.ConservationArea > "" Then Return True
                    If Me.NewItem.ConservationNotes > "" Then Return True

            End Select
            Return False
        End Function

        Protected Overrides Function GetNewItem() As Global.mivoNor.ConservationArea
            ' Each blank item is created for this collection's Site.
            Return New Global.mivoNor.ConservationArea(Me.Site)
        End Function

        Public Sub New(ByVal site As Site)
            MyBase.New(site)
        End Sub
    End Class

End Class
End Namespace
